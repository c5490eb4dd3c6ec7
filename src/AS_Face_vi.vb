Imports clipper

Public Class AS_Face_vi
    ''' <summary>
    ''' _Next and _Prev only hold links for a face list that callers keep; nothing in this class
    ''' walks them. The separate NextInSelFaceList/PrevInSelFaceList pair forms the selection lists
    ''' built by AddToSelectedFaceList and cut by RemoveFace, in which the head's PrevInSelFaceList
    ''' names the tail and the tail's NextInSelFaceList is Nothing.
    ''' </summary>
    Private _Next As AS_Face_vi
    Private _Prev As AS_Face_vi
    Private _NextInSelFaceList As AS_Face_vi
    Private _PrevInSelFaceList As AS_Face_vi
    ''' <summary>
    ''' _Polygon0 heads a singly linked chain of Polygon nodes. _CurrPolygon has two roles: Add and
    ''' AddPoylgon append at it, while PopPolygonNext, Clone, Transform, PointIsInside, Process,
    ''' SortHoles and RayIsInside move it as a loop cursor. _CurrVertex is the cursor of
    ''' PopO/PopNext and their Orig variants. Because tail and cursor share one field, a later Add
    ''' writes into whichever polygon the last loop left current.
    ''' </summary>
    Private _Polygon0 As Polygon, _CurrPolygon As Polygon, _CurrVertex As Vertex
    ''' <summary>
    ''' _Count counts polygons that hold at least one vertex: Add raises it only when it puts the
    ''' first vertex into an empty polygon, and AddPoylgon leaves it alone. Every loop of the form 0
    ''' To _Count - 1 walks that many nodes from _Polygon0 onwards.
    ''' </summary>
    Private _Count As Integer = 0
    Private _Normal As New AS_Normal
    ''' <summary>
    ''' _Box is the axis-aligned box of the working coordinates and _Box2d a rectangle lying in the
    ''' face's plane; Transform fills both, and the Box properties, GetInOutStatus, BoxesIntersept,
    ''' PointIsInside and BoudingBox2dTouches read them, so they are stale until Transform has run
    ''' after the last change of vertices.
    ''' </summary>
    Private _Box As New BoudingBox, _Box2d As New BoudingBox2d
    ''' <summary>
    ''' Process sets this True when the face takes part in the result; within this class only the
    ''' property setter can set it back to False.
    ''' </summary>
    Private _Contributes As Boolean = False
    Private _Intersects As Boolean = True
    ''' <summary>
    ''' Clear resets this flag; GetInOutStatus reports its X test through the ByRef pIsOutsideX and
    ''' does not write this field.
    ''' </summary>
    Private _IsOutsideIntersectionBoxX As Boolean = False
    Public _OrigIndex As Integer = 0
    ''' <summary>
    ''' Head of this face's cut lines, appended by AddLinie while Intersect runs: the head's Prev
    ''' names the tail and the tail's Next is Nothing. Process consumes the list with RemoveLine.
    ''' </summary>
    Private _FaceLinie0 As AS_BoolLinie = Nothing
    ''' <summary>
    ''' _SamePlaneFace0 heads the list of coplanar partner faces built by AddSamePlaneFace, with the
    ''' head's Prev naming the tail; _CurrSamePlaneFace is the cursor of
    ''' PopSamePlaneO/PopSamePlaneNext. A head whose Prev is Nothing counts as an empty list.
    ''' </summary>
    Private _SamePlaneFace0 As AS_SamePlane, _CurrSamePlaneFace As AS_SamePlane
    Private _Typ As Typ = Typ.Subject
    ''' <summary>
    ''' Record used only by SortHoles: the polygon's 2D outline in the face plane, its 2D box, its
    ''' position in the chain, for a hole the OrigIndex of the outline it was assigned to (-1 for
    ''' none), and the Polygon node itself so the chain can be relinked without copying vertices.
    ''' </summary>
    Private Structure AS_SortArea
        Public Polyline As AS_Polyline
        Public Boundingbox As AS_BoundingBox2d
        Public OrigIndex As Integer
        Public HoleIsInOrigIndex As Integer
        Public OrigPolygon As Polygon
    End Structure
    ''' <summary>
    ''' Ein Polygon (bzw. Loch), das zu dieser Fläche gehört.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class Polygon
        ''' <summary>
        ''' Vertex0 starts a circular doubly linked ring, so Vertex0.Prev is the vertex added last;
        ''' Count is the number of vertices in the ring and Next the following polygon of the face,
        ''' Nothing at the end of the chain.
        ''' </summary>
        Friend Vertex0 As Vertex
        Friend Count As Integer
        Friend IsHole As Boolean
        Friend [Next] As Polygon
    End Class
    ''' <summary>
    ''' Ein Polygon (bzw. Loch) der Boolean-Operation.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class BoolPolygon
        ''' <summary>
        ''' 2D chain built by Process and JoinPolygonEnds, whose vertices live in the shared
        ''' AS_BoolVertex2d pool. IsClosed stays False while the chain is open, and only closed
        ''' chains are handed to the clipper as clip polygons.
        ''' </summary>
        Friend Vertex0 As AS_BoolVertex2d
        Friend Count As Integer
        Friend IsHole As Boolean
        Friend IsClosed As Boolean
        Friend [Next] As BoolPolygon
    End Class
    ''' <summary>
    ''' Ein Vertex, also ein Eckpunkt.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class Vertex
        ''' <summary>
        ''' OrigX/Y/Z keep the coordinates as given to Add; X/Y/Z are the working coordinates that
        ''' Transform writes, or the longer Add overloads set directly, and that the geometry
        ''' methods read. RayIsInside and UpdateOrigVektor use the Orig values instead.
        ''' EdgeIsRounded travels with the vertex into the clipper points and back.
        ''' </summary>
        Friend OrigX As Double
        Friend OrigY As Double
        Friend OrigZ As Double
        Friend X As Double
        Friend Y As Double
        Friend Z As Double
        Friend OrigIndex As Boolean
        Friend EdgeIsRounded As Boolean
        Friend Prev As Vertex
        Friend [Next] As Vertex
    End Class
    ''' <summary>
    ''' Die Begrenzungs-Box
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class BoudingBox
        ''' <summary>
        ''' Filled by Transform from the working coordinates; all six read zero before the first
        ''' Transform.
        ''' </summary>
        Friend MaxX, MaxY, MaxZ, MinX, MinY, MinZ As Double
    End Class
    ''' <summary>
    ''' Eine Face hat immer zwei Normalen: Die original-Normale aus der Datei und die transformierte.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class AS_Normal
        ''' <summary>
        ''' OrigX/Y/Z come from the constructor, UpdateOrigVektor or SetOrigVektor; X/Y/Z stay zero
        ''' until Transform runs with pRefresh False or Clone copies them, so NormalX/Y/Z read zero
        ''' on a face that was never transformed.
        ''' </summary>
        Friend OrigX As Double
        Friend OrigY As Double
        Friend OrigZ As Double
        Friend X As Double
        Friend Y As Double
        Friend Z As Double
    End Class

    Friend Class AS_SamePlane
        Friend Face As AS_Face_vi
        Friend Prev As AS_SamePlane
        Friend [Next] As AS_SamePlane
    End Class

    Public Class BoudingBox2d
        ''' <summary>
        ''' Corners in the in-plane frame Transform builds: index 0 at (min, min), 1 at (max, min),
        ''' 2 at (max, max) and 3 at (min, max) along the two in-plane axes. Middle is the centre of
        ''' that rectangle and DiagonalLength twice the Distance from the origin to the half-size
        ''' point.
        ''' </summary>
        Friend PX(0 To 3), PY(0 To 3), PZ(0 To 3) As Double
        Friend MiddleX, MiddleY, MiddleZ As Double
        Friend DiagonalLength As Double
    End Class

    Public Enum Typ
        ''' <summary>
        ''' For a difference, Subject and Clip decide which side of a cut line Intersect starts from
        ''' and which TClipper operation Process runs for the face.
        ''' </summary>
        Subject
        Clip
    End Enum

    Public Property Box2d As BoudingBox2d
        Get
            Return _Box2d
        End Get
        Set(ByVal value As BoudingBox2d)
            _Box2d = value
        End Set
    End Property
    Public Property [Next] As AS_Face_vi
        Get
            Return _Next
        End Get
        Set(ByVal value As AS_Face_vi)
            _Next = value
        End Set
    End Property
    Public Property Prev As AS_Face_vi
        Get
            Return _Prev
        End Get
        Set(ByVal value As AS_Face_vi)
            _Prev = value
        End Set
    End Property
    Public Property NextInSelFaceList As AS_Face_vi
        Get
            Return _NextInSelFaceList
        End Get
        Set(ByVal value As AS_Face_vi)
            _NextInSelFaceList = value
        End Set
    End Property
    Public Property PrevInSelFaceList As AS_Face_vi
        Get
            Return _PrevInSelFaceList
        End Get
        Set(ByVal value As AS_Face_vi)
            _PrevInSelFaceList = value
        End Set
    End Property
    Public Property Contributes As Boolean
        Get
            Return _Contributes
        End Get
        Set(ByVal value As Boolean)
            _Contributes = value
        End Set
    End Property
    Public Property Intersects As Boolean
        Get
            Return _Intersects
        End Get
        Set(ByVal value As Boolean)
            _Intersects = value
        End Set
    End Property
    Public Property IsOutsideIntersectionBoxX As Boolean
        Get
            Return _IsOutsideIntersectionBoxX
        End Get
        Set(ByVal value As Boolean)
            _IsOutsideIntersectionBoxX = value
        End Set
    End Property

    ''' <summary>
    ''' Number of polygons holding vertices, not the number of vertices.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return _Count
        End Get
    End Property
    ''' <summary>
    ''' Returns the same field as FaceTyp, read-only.
    ''' </summary>
    Public ReadOnly Property FarbTyp() As Typ
        Get
            Return _Typ
        End Get
    End Property
    ''' <summary>
    ''' Box values are current only after Transform.
    ''' </summary>
    Public ReadOnly Property BoxMaxX() As Double
        Get
            Return _Box.MaxX
        End Get
    End Property
    Public ReadOnly Property BoxMinX() As Double
        Get
            Return _Box.MinX
        End Get
    End Property
    Public ReadOnly Property BoxMaxY() As Double
        Get
            Return _Box.MaxY
        End Get
    End Property
    Public ReadOnly Property BoxMinY() As Double
        Get
            Return _Box.MinY
        End Get
    End Property
    Public ReadOnly Property BoxMaxZ() As Double
        Get
            Return _Box.MaxZ
        End Get
    End Property
    Public ReadOnly Property BoxMinZ() As Double
        Get
            Return _Box.MinZ
        End Get
    End Property
    ''' <summary>
    ''' Working normal; zero until Transform without refresh or Clone has set it.
    ''' </summary>
    Public ReadOnly Property NormalX() As Double
        Get
            Return _Normal.X
        End Get
    End Property
    Public ReadOnly Property NormalY() As Double
        Get
            Return _Normal.Y
        End Get
    End Property
    Public ReadOnly Property NormalZ() As Double
        Get
            Return _Normal.Z
        End Get
    End Property
    ''' <summary>
    ''' Normal as given to the constructor or set by UpdateOrigVektor or SetOrigVektor.
    ''' </summary>
    Public ReadOnly Property NormalOrigX() As Double
        Get
            Return _Normal.OrigX
        End Get
    End Property
    Public ReadOnly Property NormalOrigY() As Double
        Get
            Return _Normal.OrigY
        End Get
    End Property
    Public ReadOnly Property NormalOrigZ() As Double
        Get
            Return _Normal.OrigZ
        End Get
    End Property
    Public Property FaceTyp() As Typ
        Get
            Return _Typ
        End Get
        Set(value As Typ)
            _Typ = value
        End Set
    End Property
    Public Property OrigIndex() As Integer
        Get
            Return _OrigIndex
        End Get
        Set(value As Integer)
            _OrigIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Process empties this list as it chains the lines into polygons.
    ''' </summary>
    Public Property FaceLinie0() As AS_BoolLinie
        Get
            Return _FaceLinie0
        End Get
        Set(value As AS_BoolLinie)
            _FaceLinie0 = value
        End Set
    End Property
    ''' <summary>
    ''' Dem Konstruktor muss der Normalenvektor der Ebene übergeben werden.
    ''' </summary>
    ''' <param name="pNormal">Vektor, der die Normale beschreibt.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pNormal As AS_Vector3d, ByVal pTyp As Typ, ByVal pOrigIndex As Integer)
        ' Only the original normal is stored here; the working normal waits for Transform. An
        ' empty outline polygon becomes both head and current, so Add can follow at once, while
        ' _Count stays 0 until its first vertex arrives.
        _Normal.OrigX = pNormal.X
        _Normal.OrigY = pNormal.Y
        _Normal.OrigZ = pNormal.Z
        _Typ = pTyp
        Dim lPolygon As New Polygon
        lPolygon.IsHole = False
        lPolygon.[Next] = Nothing
        lPolygon.Count = 0
        _Polygon0 = lPolygon
        _CurrPolygon = lPolygon
        _OrigIndex = pOrigIndex
    End Sub
    ''' <summary>
    ''' Fügt einen weiteren Vertex (Eckpunkt) hinzu.
    ''' </summary>
    ''' <param name="pX">X-Koordinate des neuen Vertex</param>
    ''' <param name="pY">Y-Koordinate des neuen Vertex</param>
    ''' <param name="pZ">Z-Koordinate des neuen Vertex</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double)
        ' The new vertex is spliced in just before Vertex0, which makes it the tail of the ring.
        ' Only the original coordinates are set, so X/Y/Z read zero until Transform runs with
        ' pRefresh False.
        Dim lVertex2d As New Vertex
        lVertex2d.OrigX = pX
        lVertex2d.OrigY = pY
        lVertex2d.OrigZ = pZ
        lVertex2d.OrigIndex = _CurrPolygon.Count
        ' Example: adding A, B and C gives A.Next = B, B.Next = C, C.Next = A and A.Prev = C, so a
        ' walk of Count steps from Vertex0 returns the vertices in insertion order.
        If _CurrPolygon.Vertex0 Is Nothing Then
            'Den ersten Vertex eines Polygons eintragen.
            _CurrPolygon.Vertex0 = lVertex2d
            _CurrPolygon.Vertex0.Prev = lVertex2d
            _CurrPolygon.Vertex0.Next = lVertex2d
            ' _Count grows once per polygon, at its first vertex.
            _Count += 1
        Else
            'Die weiteren Vertizes eintragen
            Dim lLastVertex As Vertex = _CurrPolygon.Vertex0.Prev

            lLastVertex.Next = lVertex2d
            _CurrPolygon.Vertex0.Prev = lVertex2d
            lVertex2d.Next = _CurrPolygon.Vertex0
            lVertex2d.Prev = lLastVertex
        End If
        _CurrPolygon.Count += 1
    End Sub
    ''' <summary>
    ''' Same ring insertion as the three-value Add, additionally recording whether the edge at this
    ''' vertex is rounded.
    ''' </summary>
    Public Sub Add(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double, ByVal pEdgeIsrounded As Boolean)
        Dim lVertex2d As New Vertex
        lVertex2d.OrigX = pX
        lVertex2d.OrigY = pY
        lVertex2d.OrigZ = pZ
        lVertex2d.OrigIndex = _CurrPolygon.Count
        lVertex2d.EdgeIsRounded = pEdgeIsrounded
        If _CurrPolygon.Vertex0 Is Nothing Then
            'Den ersten Vertex eines Polygons eintragen.
            _CurrPolygon.Vertex0 = lVertex2d
            _CurrPolygon.Vertex0.Prev = lVertex2d
            _CurrPolygon.Vertex0.Next = lVertex2d
            _Count += 1
        Else
            'Die weiteren Vertizes eintragen
            Dim lLastVertex As Vertex = _CurrPolygon.Vertex0.Prev

            lLastVertex.Next = lVertex2d
            _CurrPolygon.Vertex0.Prev = lVertex2d
            lVertex2d.Next = _CurrPolygon.Vertex0
            lVertex2d.Prev = lLastVertex
        End If
        _CurrPolygon.Count += 1
    End Sub
    ''' <summary>
    ''' Fügt einen weiteren Vertex (Eckpunkt) hinzu. Hier ist zusätzlich die Original-Position enthalten,
    ''' d.h. die Position, die im Importfile vorhanden ist.
    ''' </summary>
    ''' <param name="pOrigX">Original X-Koordinate des neuen Vertex</param>
    ''' <param name="pOrigY">Original Y-Koordinate des neuen Vertex</param>
    ''' <param name="pOrigZ">Original Z-Koordinate des neuen Vertex</param>
    ''' <param name="pX">Geometrische X-Koordinate des neuen Vertex</param>
    ''' <param name="pY">Geometrische Y-Koordinate des neuen Vertex</param>
    ''' <param name="pZ">Geometrische Z-Koordinate des neuen Vertex</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal pOrigX As Double, ByVal pOrigY As Double, ByVal pOrigZ As Double, ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double)
        ' Stores both coordinate sets, so X/Y/Z need no Transform. Clone uses this overload, which
        ' leaves EdgeIsRounded False on the copied vertices.
        Dim lVertex2d As New Vertex
        lVertex2d.OrigX = pOrigX
        lVertex2d.OrigY = pOrigY
        lVertex2d.OrigZ = pOrigZ
        lVertex2d.X = pX
        lVertex2d.Y = pY
        lVertex2d.Z = pZ
        lVertex2d.OrigIndex = _CurrPolygon.Count
        If _CurrPolygon.Vertex0 Is Nothing Then
            'Den ersten Vertex eines Polygons eintragen.
            _CurrPolygon.Vertex0 = lVertex2d
            _CurrPolygon.Vertex0.Prev = lVertex2d
            _CurrPolygon.Vertex0.Next = lVertex2d
            _Count += 1
        Else
            'Die weiteren Vertizes eintragen
            Dim lLastVertex As Vertex = _CurrPolygon.Vertex0.Prev

            lLastVertex.Next = lVertex2d
            _CurrPolygon.Vertex0.Prev = lVertex2d
            lVertex2d.Next = _CurrPolygon.Vertex0
            lVertex2d.Prev = lLastVertex
        End If
        _CurrPolygon.Count += 1
    End Sub
    ''' <summary>
    ''' Full overload; Process uses it to rebuild the face from the clipper solution, passing zero
    ''' original coordinates and the rounded flag of each solution point.
    ''' </summary>
    Public Sub Add(ByVal pOrigX As Double, ByVal pOrigY As Double, ByVal pOrigZ As Double, ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double, ByVal pEdgeIsrounded As Boolean)
        Dim lVertex2d As New Vertex
        lVertex2d.OrigX = pOrigX
        lVertex2d.OrigY = pOrigY
        lVertex2d.OrigZ = pOrigZ
        lVertex2d.X = pX
        lVertex2d.Y = pY
        lVertex2d.Z = pZ
        lVertex2d.EdgeIsRounded = pEdgeIsrounded
        lVertex2d.OrigIndex = _CurrPolygon.Count
        If _CurrPolygon.Vertex0 Is Nothing Then
            'Den ersten Vertex eines Polygons eintragen.
            _CurrPolygon.Vertex0 = lVertex2d
            _CurrPolygon.Vertex0.Prev = lVertex2d
            _CurrPolygon.Vertex0.Next = lVertex2d
            _Count += 1
        Else
            'Die weiteren Vertizes eintragen
            Dim lLastVertex As Vertex = _CurrPolygon.Vertex0.Prev

            lLastVertex.Next = lVertex2d
            _CurrPolygon.Vertex0.Prev = lVertex2d
            lVertex2d.Next = _CurrPolygon.Vertex0
            lVertex2d.Prev = lLastVertex
        End If
        _CurrPolygon.Count += 1
    End Sub
    ''' <summary>
    ''' Eine Fläche kann mehrere Polygone enthalten, d.h. eine Fläche kann Löcher enthalten. Durch das
    ''' Attribut IsHole kann das Polygon als Loch gekennzeichnet werden.
    ''' </summary>
    ''' <param name="pIsHole">False, wenn das Polygon eine Außenlinie darstellt, True, wenn das Polygon ein Loch
    ''' darstellt.</param>
    ''' <remarks></remarks>
    Public Sub AddPoylgon(ByVal pIsHole As Boolean)
        ' Appends after _CurrPolygon and makes the new polygon current. When _CurrPolygon is
        ' Nothing, as after Clear, after PopPolygon0 or after a loop that ran past the last
        ' polygon, the new polygon becomes the head and the previous chain is no longer
        ' referenced. _Count changes only when Add later puts a vertex into it.
        Dim lPolygon As New Polygon
        lPolygon.IsHole = pIsHole
        lPolygon.[Next] = Nothing
        lPolygon.Count = 0
        If _CurrPolygon Is Nothing Then
            _Polygon0 = lPolygon
        Else
            _CurrPolygon.Next = lPolygon
        End If
        _CurrPolygon = lPolygon
    End Sub
    ''' <summary>
    ''' Löscht den Inhalt der Ebene.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        ' Leaves no current polygon, so AddPoylgon must come before the next Add. Boxes, normals,
        ' cut lines and the coplanar list are kept.
        _Polygon0 = Nothing
        _CurrPolygon = Nothing
        _Count = 0
        _IsOutsideIntersectionBoxX = False
    End Sub
    ''' <summary>
    ''' Klont die Ebene.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Clone() As AS_Face_vi
        ' The copy is constructed with this face's working normal as its original normal, which
        ' the next lines overwrite with exact copies of both normals.
        Clone = New AS_Face_vi(New AS_Vector3d(_Normal.X, _Normal.Y, _Normal.Z), _Typ, _OrigIndex)
        Dim lVertex As Vertex
        Dim lOrigX As Double = 0.0, lOrigY As Double = 0.0, lOrigZ As Double = 0.0
        Dim lX As Double = 0.0, lY As Double = 0.0, lZ As Double = 0.0
        Clone._Normal.OrigX = _Normal.OrigX : Clone._Normal.OrigY = _Normal.OrigY : Clone._Normal.OrigZ = _Normal.OrigZ
        Clone._Normal.X = _Normal.X : Clone._Normal.Y = _Normal.Y : Clone._Normal.Z = _Normal.Z
        ' Walks this face's polygons with the shared cursor, so afterwards _CurrPolygon stands
        ' past the last counted polygon. The first polygon is filled into the head the constructor
        ' made, which keeps IsHole False; later ones come from AddPoylgon with their own IsHole.
        _CurrPolygon = _Polygon0
        For lPolygonCounter As Integer = 0 To _Count - 1
            If lPolygonCounter > 0 Then
                Clone.AddPoylgon(_CurrPolygon.IsHole)
            End If
            lVertex = _CurrPolygon.Vertex0
            For lVertexCounter As Integer = 0 To _CurrPolygon.Count - 1
                lOrigX = lVertex.OrigX
                lOrigY = lVertex.OrigY
                lOrigZ = lVertex.OrigZ
                lX = lVertex.X
                lY = lVertex.Y
                lZ = lVertex.Z
                Clone.Add(lOrigX, lOrigY, lOrigZ, lX, lY, lZ)
                lVertex = lVertex.Next
            Next
            _CurrPolygon = _CurrPolygon.Next
        Next
        Return Clone
    End Function
    ''' <summary>
    ''' Setzt die Abfrage der Polygone auf den Anfang zurück.
    ''' </summary>
    ''' <returns>False, wenn _Polygon0 Nothing ist.</returns>
    ''' <remarks></remarks>
    Public Function PopPolygon0() As Boolean
        ' Resets the polygon cursor to Nothing so that the next PopPolygonNext returns the head;
        ' the result only tells whether any polygon exists.
        _CurrPolygon = Nothing
        If Not _Polygon0 Is Nothing Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Wählt das nächste Polygon als aktuelles Polygon für Abfragen aus. Durch die Funktion können alle 
    ''' Polygone der Ebene abgefragt werden.
    ''' </summary>
    ''' <param name="pCount">Variable, in die die Anzahl der Punkte des Polygons eingetragen wird.</param>
    ''' <param name="pIsHole">Variable, in die eingetragen wird, ob das Polygon ein Loch ist.</param>
    ''' <returns>False, wenn alle Polygone durchlaufen sind, True, wenn ein weiteres Polygon abzufragen ist.</returns>
    ''' <remarks></remarks>
    Public Function PopPolygonNext(ByRef pCount As Integer, ByRef pIsHole As Boolean) As Boolean
        ' pCount is zeroed first so it reads 0 once the chain is exhausted; pIsHole keeps its old
        ' value in that case.
        pCount = 0
        If _CurrPolygon Is Nothing Then
            _CurrPolygon = _Polygon0
        Else
            _CurrPolygon = _CurrPolygon.Next
        End If
        If Not _CurrPolygon Is Nothing Then
            pCount = _CurrPolygon.Count
            pIsHole = _CurrPolygon.IsHole
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Beginnt die Abfrage der Vertizes des aktuellen Polygons.
    ''' </summary>
    ''' <param name="pX">Variable, in die die geometrische X-Koordinate eingetragen wird</param>
    ''' <param name="pY">Variable, in die die geometrische Y-Koordinate eingetragen wird</param>
    ''' <param name="pZ">Variable, in die die geometrische Z-Koordinate eingetragen wird</param>
    ''' <remarks></remarks>
    Public Sub PopO(ByRef pX As Double, ByRef pY As Double, ByRef pZ As Double)
        ' Yields the first vertex and leaves _CurrVertex on the second, so PopNext must follow
        ' this call. With no current polygon or an empty one, the outputs and _CurrVertex are left
        ' unchanged.
        If Not _CurrPolygon Is Nothing AndAlso Not _CurrPolygon.Vertex0 Is Nothing Then
            pX = _CurrPolygon.Vertex0.X
            pY = _CurrPolygon.Vertex0.Y
            pZ = _CurrPolygon.Vertex0.Z
            _CurrVertex = _CurrPolygon.Vertex0.Next
        End If
    End Sub
    ''' <summary>
    ''' Beginnt die Abfrage der originalen Vertizes des aktuellen Polygons.
    ''' </summary>
    ''' <param name="pX">Variable, in die die originale X-Koordinate eingetragen wird</param>
    ''' <param name="pY">Variable, in die die originale Y-Koordinate eingetragen wird</param>
    ''' <param name="pZ">Variable, in die die originale Z-Koordinate eingetragen wird</param>
    ''' <remarks></remarks>
    Public Sub PopOrigO(ByRef pX As Double, ByRef pY As Double, ByRef pZ As Double)
        If Not _CurrPolygon Is Nothing AndAlso Not _CurrPolygon.Vertex0 Is Nothing Then
            pX = _CurrPolygon.Vertex0.OrigX
            pY = _CurrPolygon.Vertex0.OrigY
            pZ = _CurrPolygon.Vertex0.OrigZ
            _CurrVertex = _CurrPolygon.Vertex0.Next
        End If
    End Sub
    ''' <summary>
    ''' Wählt den nächsten Vertex aus und trägt (pX, pY, pZ) ein. 
    ''' </summary>
    ''' <param name="pX">Variable, in die die geometrische X-Koordinate eingetragen wird</param>
    ''' <param name="pY">Variable, in die die geometrische Y-Koordinate eingetragen wird</param>
    ''' <param name="pZ">Variable, in die die geometrische Z-Koordinate eingetragen wird</param>
    ''' <remarks></remarks>
    Public Sub PopNext(ByRef pX As Double, ByRef pY As Double, ByRef pZ As Double)
        ' The ring has no end: after the last vertex the cursor is back on Vertex0, so callers
        ' bound their loops by the polygon's Count, and one extra call just yields Vertex0 again.
        If Not _CurrVertex Is Nothing Then
            pX = _CurrVertex.X
            pY = _CurrVertex.Y
            pZ = _CurrVertex.Z
            _CurrVertex = _CurrVertex.Next
        End If
    End Sub
    ''' <summary>
    ''' Wählt den nächsten Vertex aus und trägt die originalen Koordinaten ein. 
    ''' </summary>
    ''' <param name="pX">Variable, in die die originale X-Koordinate eingetragen wird</param>
    ''' <param name="pY">Variable, in die die originale Y-Koordinate eingetragen wird</param>
    ''' <param name="pZ">Variable, in die die originale Z-Koordinate eingetragen wird</param>
    ''' <remarks></remarks>
    Public Sub PopOrigNext(ByRef pX As Double, ByRef pY As Double, ByRef pZ As Double)
        ' Shares _CurrVertex with PopNext, so either may continue a walk begun by PopO or
        ' PopOrigO.
        If Not _CurrVertex Is Nothing Then
            pX = _CurrVertex.OrigX
            pY = _CurrVertex.OrigY
            pZ = _CurrVertex.OrigZ
            _CurrVertex = _CurrVertex.Next
        End If
    End Sub
    ''' <summary>
    ''' The four-output variants also hand out each vertex's EdgeIsRounded flag.
    ''' </summary>
    Public Sub PopO(ByRef pX As Double, ByRef pY As Double, ByRef pZ As Double, ByRef pIsRounded As Boolean)
        If Not _CurrPolygon Is Nothing AndAlso Not _CurrPolygon.Vertex0 Is Nothing Then
            pX = _CurrPolygon.Vertex0.X
            pY = _CurrPolygon.Vertex0.Y
            pZ = _CurrPolygon.Vertex0.Z
            pIsRounded = _CurrPolygon.Vertex0.EdgeIsRounded
            _CurrVertex = _CurrPolygon.Vertex0.Next
        End If
    End Sub
    Public Sub PopNext(ByRef pX As Double, ByRef pY As Double, ByRef pZ As Double, ByRef pIsRounded As Boolean)
        If Not _CurrVertex Is Nothing Then
            pX = _CurrVertex.X
            pY = _CurrVertex.Y
            pZ = _CurrVertex.Z
            pIsRounded = _CurrVertex.EdgeIsRounded
            _CurrVertex = _CurrVertex.Next
        End If
    End Sub
    ''' <summary>
    ''' Marks the vertex at zero-based pIndex of the first polygon only; an index outside 0 to Count
    ''' - 1 changes nothing. Both cursors are moved, so this must not run in the middle of a
    ''' PopO/PopNext walk.
    ''' </summary>
    Public Sub SetEdgeRounded(pIndex As Integer)
        If Not _Polygon0 Is Nothing Then
            _CurrPolygon = _Polygon0
            If Not _CurrPolygon.Vertex0 Is Nothing Then
                _CurrVertex = _CurrPolygon.Vertex0
                For lCount As Integer = 0 To _CurrPolygon.Count - 1
                    If lCount = pIndex Then
                        _CurrVertex.EdgeIsRounded = True
                        Exit For
                    End If
                    _CurrVertex = _CurrVertex.Next
                Next
            End If
        End If
    End Sub
    Public Sub PopSamePlaneO(ByRef pFace As AS_Face_vi)
        ' Starts a walk of the coplanar list: yields the first partner and leaves the cursor on
        ' the second, or Nothing when the head holds no face.
        If Not _SamePlaneFace0 Is Nothing AndAlso Not _SamePlaneFace0.Face Is Nothing Then
            pFace = _SamePlaneFace0.Face
            _CurrSamePlaneFace = _SamePlaneFace0.Next
        Else
            pFace = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Liefert die nächste Face, die in derselben Ebene liegt.
    ''' </summary>
    ''' <param name="pFace">Variable, in die die gefundene Face eingetragen wird.</param>
    ''' <remarks></remarks>
    Public Sub PopSamePlaneNext(ByRef pFace As AS_Face_vi)
        ' Yields Nothing once the cursor has run past the tail, so a caller loops until pFace is
        ' Nothing.
        If Not _CurrSamePlaneFace Is Nothing Then
            pFace = _CurrSamePlaneFace.Face
            _CurrSamePlaneFace = _CurrSamePlaneFace.Next
        Else
            pFace = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Verschiebt die Face von ihrer Original-Position in die transformierte Lage.
    ''' </summary>
    ''' <param name="pPosition">Position des Einfügepunkts</param>
    ''' <param name="pVectorX">Vektor der X-Achse.</param>
    ''' <param name="pVectorY">Vektor der Y-Achse.</param>
    ''' <param name="pVectorZ">Vektor der Z-Achse.</param>
    ''' <param name="pMinX">Minimal-Wert der Begrenzungsbox in Richtung X.</param>
    ''' <param name="pMinY">Minimal-Wert der Begrenzungsbox in Richtung Y.</param>
    ''' <param name="pMinZ">Minimal-Wert der Begrenzungsbox in Richtung Z.</param>
    ''' <param name="pMaxX">Maximal-Wert der Begrenzungsbox in Richtung X.</param>
    ''' <param name="pMaxY">Maximal-Wert der Begrenzungsbox in Richtung Y.</param>
    ''' <param name="pMaxZ">Maximal-Wert der Begrenzungsbox in Richtung Z.</param>
    ''' <remarks></remarks>
    Public Sub Transform(ByVal pPosition As AS_Point3d, ByVal pVectorX As AS_Vector3d, ByVal pVectorY As AS_Vector3d, ByVal pVectorZ As AS_Vector3d, _
                         ByRef pMinX As Double, ByRef pMinY As Double, ByRef pMinZ As Double, ByRef pMaxX As Double, ByRef pMaxY As Double, ByRef pMaxZ As Double, _
                         ByRef pBoxfound As Boolean, ByRef pBoxHasArea As Boolean, ByVal pRefresh As Boolean)
        Dim lVertex2d As Vertex
        Dim lMiddleX As Double, lMiddleY As Double, lMiddleZ As Double
        Dim lMaxX2d As Double, lMaxY2d As Double, lMinX2d As Double, lMinY2d As Double
        Dim lX2d As Double, lY2d As Double
        Dim lIsFirstPoint2d As Boolean, lIsFirstPoint As Boolean
        Dim lNvlMinX_Z As Double, lNvlMinY_Z As Double, lNvlMaxZ_Z As Double
        Dim lNvlClockX As Double, lNvlClockY As Double, lNvlClockZ As Double
        Dim lOrigX As Double = 0.0
        Dim lOrigY As Double = 0.0
        Dim lOrigZ As Double = 0.0
        Dim lBoxX As Double, lBoxY As Double
        Dim lNoOfAreas As Integer
        ' pBoxHasArea starts True and is cleared at the end when the 3D box spans fewer than two
        ' axes or no vertex was seen.
        pBoxHasArea = True
        ' With pRefresh True the stored X/Y/Z and the working normal are reused and only the boxes
        ' are rebuilt; with False the original values are mapped again through pPosition and the
        ' three axis vectors.
        If Not pRefresh Then
            lOrigX = _Normal.OrigX
            lOrigY = _Normal.OrigY
            lOrigZ = _Normal.OrigZ
            ' The normal is mapped with a zero origin, so only the axis vectors act on it and the
            ' insertion point does not shift it.
            _Normal.X = TransformBy(0.0, 0.0, 0.0, pVectorX, lOrigX, lOrigY, lOrigZ)
            _Normal.Y = TransformBy(0.0, 0.0, 0.0, pVectorY, lOrigX, lOrigY, lOrigZ)
            _Normal.Z = TransformBy(0.0, 0.0, 0.0, pVectorZ, lOrigX, lOrigY, lOrigZ)
        End If

        lNvlMinX_Z = 0.0
        lNvlMinY_Z = 0.0
        lNvlMaxZ_Z = 0.0
        lNvlClockX = 0.0
        lNvlClockY = 0.0
        lNvlClockZ = 0.0
        lX2d = 0.0
        lY2d = 0.0
        lMaxX2d = 0.0
        lMaxY2d = 0.0
        lMinX2d = 0.0
        lMinY2d = 0.0
        lMiddleX = 0.0
        lMiddleY = 0.0
        lMiddleZ = 0.0
        lIsFirstPoint = False
        lIsFirstPoint2d = False
        ' Reference axis for the in-plane frame: the X axis when the normal's X part is below
        ' Cos(45) in magnitude, otherwise the Z axis, so a normal lying along X never gets X as
        ' its reference. Process and SortHoles choose the same way, so all three build the same
        ' in-plane axes for a given normal.
        If Math.Abs(NormalX) < Cos(45) Then
            lNvlMinX_Z = 1
            lNvlMinY_Z = 0
            lNvlMaxZ_Z = 0
        Else
            lNvlMinX_Z = 0
            lNvlMinY_Z = 0
            lNvlMaxZ_Z = 1
        End If
        ' The first call derives lNvlClock from the reversed normal and the reference, the second
        ' replaces the reference with a vector derived from the normal and lNvlClock, giving the
        ' two in-plane axes used below. The If has an empty body; the calls are made for their
        ' ByRef outputs.
        If GetNormalVektor(-NormalX, -NormalY, -NormalZ, 0.0, 0.0, 0.0, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lNvlClockX, lNvlClockY, lNvlClockZ, IdentischToleranz) = 0 AndAlso _
           GetNormalVektor(NormalX, NormalY, NormalZ, 0.0, 0.0, 0.0, lNvlClockX, lNvlClockY, lNvlClockZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, IdentischToleranz) = 0 Then
        End If
        pBoxfound = False
        _CurrPolygon = _Polygon0
        ' Loops the counted polygons through the shared cursor, so any position a caller held in
        ' _CurrPolygon is lost.
        For lPolygonCounter As Integer = 0 To _Count - 1
            lVertex2d = _CurrPolygon.Vertex0
            For lVertexCounter As Integer = 0 To _CurrPolygon.Count - 1
                If Not pRefresh Then
                    lOrigX = lVertex2d.OrigX
                    lOrigY = lVertex2d.OrigY
                    lOrigZ = lVertex2d.OrigZ
                    ' New working coordinates are rounded with RoundToPrecision to ScanToleranz
                    ' before they are stored, so every later tolerance test compares rounded
                    ' values.
                    lVertex2d.X = RoundToPrecision(TransformBy(pPosition, pVectorX, lOrigX, lOrigY, lOrigZ), ScanToleranz)
                    lVertex2d.Y = RoundToPrecision(TransformBy(pPosition, pVectorY, lOrigX, lOrigY, lOrigZ), ScanToleranz)
                    lVertex2d.Z = RoundToPrecision(TransformBy(pPosition, pVectorZ, lOrigX, lOrigY, lOrigZ), ScanToleranz)
                End If
                ' The first vertex seeds all six bounds; later vertices only widen them.
                If Not pBoxfound Then
                    _Box.MaxX = lVertex2d.X
                    _Box.MinX = lVertex2d.X
                    _Box.MaxY = lVertex2d.Y
                    _Box.MinY = lVertex2d.Y
                    _Box.MaxZ = lVertex2d.Z
                    _Box.MinZ = lVertex2d.Z
                    pBoxfound = True
                Else
                    If lVertex2d.X > _Box.MaxX Then _Box.MaxX = lVertex2d.X
                    If lVertex2d.X < _Box.MinX Then _Box.MinX = lVertex2d.X
                    If lVertex2d.Y > _Box.MaxY Then _Box.MaxY = lVertex2d.Y
                    If lVertex2d.Y < _Box.MinY Then _Box.MinY = lVertex2d.Y
                    If lVertex2d.Z > _Box.MaxZ Then _Box.MaxZ = lVertex2d.Z
                    If lVertex2d.Z < _Box.MinZ Then _Box.MinZ = lVertex2d.Z
                End If

                ' The first vertex becomes the origin of the 2D frame; every vertex's coordinates
                ' along the two in-plane axes, measured from it, are folded into a 2D minimum and
                ' maximum.
                If Not lIsFirstPoint Then
                    lIsFirstPoint = True
                    lMiddleX = lVertex2d.X
                    lMiddleY = lVertex2d.Y
                    lMiddleZ = lVertex2d.Z
                End If
                lX2d = TransformBy(lMiddleX, lMiddleY, lMiddleZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lVertex2d.X, lVertex2d.Y, lVertex2d.Z)
                lY2d = TransformBy(lMiddleX, lMiddleY, lMiddleZ, lNvlClockX, lNvlClockY, lNvlClockZ, lVertex2d.X, lVertex2d.Y, lVertex2d.Z)
                If Not lIsFirstPoint2d Then
                    lIsFirstPoint2d = True
                    lMinX2d = lX2d
                    lMinY2d = lY2d
                    lMaxX2d = lX2d
                    lMaxY2d = lY2d
                Else
                    lMinX2d = Math.Min(lX2d, lMinX2d)
                    lMinY2d = Math.Min(lY2d, lMinY2d)
                    lMaxX2d = Math.Max(lX2d, lMaxX2d)
                    lMaxY2d = Math.Max(lY2d, lMaxY2d)
                End If
                lVertex2d = lVertex2d.Next
            Next
            _CurrPolygon = _CurrPolygon.Next
        Next
        ' Turns the 2D extent back into 3D, each corner being origin + x·axis1 + y·axis2. Example
        ' with axes (1,0,0) and (0,1,0), origin (5,5,0) and 2D ranges x −1 to 3, y 0 to 2: corners
        ' (4,5,0), (8,5,0), (8,7,0), (4,7,0); half sizes 2 and 1 give the centre (6,6,0) and
        ' DiagonalLength twice Distance(0, 0, 2, 1).
        If lIsFirstPoint AndAlso lIsFirstPoint2d Then
            _Box2d.PX(0) = lMiddleX + lMinX2d * lNvlMinX_Z + lMinY2d * lNvlClockX
            _Box2d.PY(0) = lMiddleY + lMinX2d * lNvlMinY_Z + lMinY2d * lNvlClockY
            _Box2d.PZ(0) = lMiddleZ + lMinX2d * lNvlMaxZ_Z + lMinY2d * lNvlClockZ
            _Box2d.PX(1) = lMiddleX + lMaxX2d * lNvlMinX_Z + lMinY2d * lNvlClockX
            _Box2d.PY(1) = lMiddleY + lMaxX2d * lNvlMinY_Z + lMinY2d * lNvlClockY
            _Box2d.PZ(1) = lMiddleZ + lMaxX2d * lNvlMaxZ_Z + lMinY2d * lNvlClockZ
            _Box2d.PX(2) = lMiddleX + lMaxX2d * lNvlMinX_Z + lMaxY2d * lNvlClockX
            _Box2d.PY(2) = lMiddleY + lMaxX2d * lNvlMinY_Z + lMaxY2d * lNvlClockY
            _Box2d.PZ(2) = lMiddleZ + lMaxX2d * lNvlMaxZ_Z + lMaxY2d * lNvlClockZ
            _Box2d.PX(3) = lMiddleX + lMinX2d * lNvlMinX_Z + lMaxY2d * lNvlClockX
            _Box2d.PY(3) = lMiddleY + lMinX2d * lNvlMinY_Z + lMaxY2d * lNvlClockY
            _Box2d.PZ(3) = lMiddleZ + lMinX2d * lNvlMaxZ_Z + lMaxY2d * lNvlClockZ
            lBoxX = (lMaxX2d - lMinX2d) / 2.0
            lBoxY = (lMaxY2d - lMinY2d) / 2.0
            _Box2d.MiddleX = lMiddleX + (lMinX2d + lBoxX) * lNvlMinX_Z + (lMinY2d + lBoxY) * lNvlClockX
            _Box2d.MiddleY = lMiddleY + (lMinX2d + lBoxX) * lNvlMinY_Z + (lMinY2d + lBoxY) * lNvlClockY
            _Box2d.MiddleZ = lMiddleZ + (lMinX2d + lBoxX) * lNvlMaxZ_Z + (lMinY2d + lBoxY) * lNvlClockZ
            _Box2d.DiagonalLength = Distance(0.0, 0.0, lBoxX, lBoxY) * 2.0
        End If
        ' lNoOfAreas counts the axes along which the box is wider than ClipPlaneIdentischToleranz.
        ' Fewer than two means the vertices lie on a line or a point: a face spanning 10 in X and
        ' nothing in Y and Z counts 1 and has no area, while one spanning X and Y counts 2.
        If pBoxfound Then
            pMaxX = _Box.MaxX
            pMaxY = _Box.MaxY
            pMaxZ = _Box.MaxZ
            pMinX = _Box.MinX
            pMinY = _Box.MinY
            pMinZ = _Box.MinZ
            lNoOfAreas = 0
            If _Box.MaxX > _Box.MinX + ClipPlaneIdentischToleranz Then _
                lNoOfAreas += 1
            If _Box.MaxY > _Box.MinY + ClipPlaneIdentischToleranz Then _
                lNoOfAreas += 1
            If _Box.MaxZ > _Box.MinZ + ClipPlaneIdentischToleranz Then _
                lNoOfAreas += 1
            If lNoOfAreas < 2 Then
                pBoxHasArea = False
            End If
        Else
            ' With no vertex at all the ByRef box outputs keep the caller's values and the face
            ' counts as having no area.
            pBoxHasArea = False
        End If
    End Sub
    ''' <summary>
    ''' Bestimmt, ob die Face ganz innerhalb, ganz außerhalb oder auf der Intersection-Box liegt.
    ''' </summary>
    ''' <param name="pBox">Die Intersection-Box des zu bearbeitenden Blocks.</param>
    ''' <param name="pIsOutsideX">True, wenn eine Subject-Face in X außerhalb der Intersection-Box liegt.</param>
    ''' <param name="pIsTouchingX">Wird auf False gesetzt.</param>
    ''' <returns>Die Lage der Face zur Box.</returns>
    ''' <remarks></remarks>
    Public Function GetInOutStatus(ByVal pBox As AS_BoundingBox, ByRef pIsOutsideX As Boolean, ByRef pIsTouchingX As Boolean, ByVal pInSideBox As AS_BoundingBox, _
                                   ByRef pSetInbox As Boolean, ByRef pBeamMinZ As AS_Face_vi, ByRef pBeamMaxZ As AS_Face_vi, _
                                   ByRef pBeamMinY As AS_Face_vi, ByRef pBeamMaxY As AS_Face_vi, ByRef middlePoint As AS_Point3d, _
                                   ByRef pBeamMinZDelete As Boolean, ByRef pBeamMaxZDelete As Boolean, ByRef pBeamMinYDelete As Boolean, ByRef pBeamMaxYDelete As Boolean, _
                                   pIsSubject As Boolean, pInBoxExists As Boolean) As AS_InOutStatus
        Dim lEdgeIsTouching As Boolean
        ' The status starts at ioInOut, meaning the face crosses the box, and is narrowed below.
        ' Every comparison widens or shrinks a bound by ClipPlaneIdentischToleranz, and _Box must
        ' be current from Transform.
        Dim lInOutStatus As AS_InOutStatus = AS_InOutStatus.ioInOut
        pIsOutsideX = False
        pIsTouchingX = False
        lEdgeIsTouching = False
        ' With pSetInbox, a middlePoint.X clearly inside the face's X range sets lEdgeIsTouching,
        ' which later files the face into a beam list or sets a delete flag; a middlePoint.X only
        ' inside the tolerance band around that range clears pSetInbox, so the face will not
        ' narrow pInSideBox.
        If pSetInbox Then
            If middlePoint.X > _Box.MinX + ClipPlaneIdentischToleranz AndAlso middlePoint.X < _Box.MaxX - ClipPlaneIdentischToleranz Then
                lEdgeIsTouching = True
            ElseIf middlePoint.X > _Box.MinX - ClipPlaneIdentischToleranz AndAlso middlePoint.X < _Box.MaxX + ClipPlaneIdentischToleranz Then
                pSetInbox = False
            End If
        End If

        'Flache Faces, die senkrecht zu einer Achse liegen.
        Dim lFlatFaceX As Boolean = False
        ' A face is flat along an axis when its extent there is below the tolerance. Only the
        ' first flat axis in the order X, Y, Z is examined, since the branches are chained with
        ' ElseIf.
        Dim lFlatFaceY As Boolean = False
        Dim lFlatFaceZ As Boolean = False
        If _Box.MaxX - _Box.MinX < ClipPlaneIdentischToleranz Then
            lFlatFaceX = True
        End If
        If _Box.MaxY - _Box.MinY < ClipPlaneIdentischToleranz Then
            lFlatFaceY = True
        End If
        If _Box.MaxZ - _Box.MinZ < ClipPlaneIdentischToleranz Then
            lFlatFaceZ = True
        End If

        If lFlatFaceX OrElse lFlatFaceY OrElse lFlatFaceZ Then
            If lFlatFaceX Then
                ' A face flat in X lies wholly outside when its X plane is beyond the box's X
                ' range by more than the tolerance.
                If _Box.MaxX < pBox.MinX - ClipPlaneIdentischToleranz OrElse _Box.MinX > pBox.MaxX + ClipPlaneIdentischToleranz Then
                    lInOutStatus = AS_InOutStatus.ioAllOutside
                Else
                    ' With pSetInbox the face narrows pInSideBox from the side it is nearer to:
                    ' for pBox X 0 to 10, a face at X = 2 lies below the centre 5 and raises MinX
                    ' to at least 2, while one at X = 8 lowers MaxX to at most 8.
                    If pSetInbox Then
                        If (_Box.MaxX + _Box.MinX) / 2.0 < (pBox.MaxX + pBox.MinX) / 2.0 Then
                            pInSideBox.MinX = Math.Max(_Box.MaxX, pInSideBox.MinX)
                        Else
                            pInSideBox.MaxX = Math.Min(_Box.MinX, pInSideBox.MaxX)
                        End If
                    End If
                    If pInBoxExists Then
                        ' ioInside needs the flat coordinate strictly inside pInSideBox and the
                        ' other two axes inside it with tolerance allowed; ioAllInside also needs
                        ' those two axes strictly inside. The Y and Z branches repeat this with
                        ' the axes swapped.
                        If _Box.MaxX < pInSideBox.MaxX - ClipPlaneIdentischToleranz AndAlso _Box.MinX > pInSideBox.MinX + ClipPlaneIdentischToleranz AndAlso _Box.MaxY < pInSideBox.MaxY + ClipPlaneIdentischToleranz AndAlso _Box.MinY > pInSideBox.MinY - ClipPlaneIdentischToleranz AndAlso _Box.MaxZ < pInSideBox.MaxZ + ClipPlaneIdentischToleranz AndAlso _Box.MinZ > pInSideBox.MinZ - ClipPlaneIdentischToleranz Then
                            lInOutStatus = AS_InOutStatus.ioInside
                            If _Box.MaxY < pInSideBox.MaxY - ClipPlaneIdentischToleranz AndAlso _Box.MinY > pInSideBox.MinY + ClipPlaneIdentischToleranz AndAlso _Box.MaxZ < pInSideBox.MaxZ - ClipPlaneIdentischToleranz AndAlso _Box.MinZ > pInSideBox.MinZ + ClipPlaneIdentischToleranz Then
                                lInOutStatus = AS_InOutStatus.ioAllInside
                            End If
                        End If
                    End If
                End If
            ElseIf lFlatFaceY Then
                If _Box.MaxY < pBox.MinY - ClipPlaneIdentischToleranz OrElse _Box.MinY > pBox.MaxY + ClipPlaneIdentischToleranz Then
                    lInOutStatus = AS_InOutStatus.ioAllOutside
                Else
                    If pSetInbox Then
                        If (_Box.MaxY + _Box.MinY) / 2.0 < (pBox.MaxY + pBox.MinY) / 2.0 Then
                            pInSideBox.MinY = Math.Max(_Box.MaxY, pInSideBox.MinY)
                        Else
                            pInSideBox.MaxY = Math.Min(_Box.MinY, pInSideBox.MaxY)
                        End If
                    End If
                    If pInBoxExists Then
                        If _Box.MaxY < pInSideBox.MaxY - ClipPlaneIdentischToleranz AndAlso _Box.MinY > pInSideBox.MinY + ClipPlaneIdentischToleranz AndAlso _Box.MaxX < pInSideBox.MaxX + ClipPlaneIdentischToleranz AndAlso _Box.MinX > pInSideBox.MinX - ClipPlaneIdentischToleranz AndAlso _Box.MaxZ < pInSideBox.MaxZ + ClipPlaneIdentischToleranz AndAlso _Box.MinZ > pInSideBox.MinZ - ClipPlaneIdentischToleranz Then
                            lInOutStatus = AS_InOutStatus.ioInside
                            If _Box.MaxX < pInSideBox.MaxX - ClipPlaneIdentischToleranz AndAlso _Box.MinX > pInSideBox.MinX + ClipPlaneIdentischToleranz AndAlso _Box.MaxZ < pInSideBox.MaxZ - ClipPlaneIdentischToleranz AndAlso _Box.MinZ > pInSideBox.MinZ + ClipPlaneIdentischToleranz Then
                                lInOutStatus = AS_InOutStatus.ioAllInside
                            End If
                        End If
                    End If
                End If
                ' For a Y-flat face with lEdgeIsTouching set: a middlePoint.Y within the face's Y
                ' band clears pSetInbox; above it the face is appended to the pBeamMinY list and
                ' below it to pBeamMaxY, each unless the matching delete flag was set by an
                ' earlier call.
                If lEdgeIsTouching Then
                    If middlePoint.Y > _Box.MinY - ClipPlaneIdentischToleranz Then
                        If middlePoint.Y < _Box.MaxY + ClipPlaneIdentischToleranz Then
                            pSetInbox = False
                        Else
                            If Not pBeamMinYDelete Then
                                AddToSelectedFaceList(pBeamMinY, Me)
                            End If
                        End If
                    Else
                        If Not pBeamMaxYDelete Then
                            AddToSelectedFaceList(pBeamMaxY, Me)
                        End If
                    End If
                End If
            ElseIf lFlatFaceZ Then
                If _Box.MaxZ < pBox.MinZ - ClipPlaneIdentischToleranz OrElse _Box.MinZ > pBox.MaxZ + ClipPlaneIdentischToleranz Then
                    lInOutStatus = AS_InOutStatus.ioAllOutside
                Else
                    If pSetInbox Then
                        If (_Box.MaxZ + _Box.MinZ) / 2.0 < (pBox.MaxZ + pBox.MinZ) / 2.0 Then
                            pInSideBox.MinZ = Math.Max(_Box.MaxZ, pInSideBox.MinZ)
                        Else
                            pInSideBox.MaxZ = Math.Min(_Box.MinZ, pInSideBox.MaxZ)
                        End If
                    End If
                    If pInBoxExists Then
                        If _Box.MaxZ < pInSideBox.MaxZ - ClipPlaneIdentischToleranz AndAlso _Box.MinZ > pInSideBox.MinZ + ClipPlaneIdentischToleranz AndAlso _Box.MaxX < pInSideBox.MaxX + ClipPlaneIdentischToleranz AndAlso _Box.MinX > pInSideBox.MinX - ClipPlaneIdentischToleranz AndAlso _Box.MaxY < pInSideBox.MaxY + ClipPlaneIdentischToleranz AndAlso _Box.MinY > pInSideBox.MinY - ClipPlaneIdentischToleranz Then
                            lInOutStatus = AS_InOutStatus.ioInside
                            If _Box.MaxX < pInSideBox.MaxX - ClipPlaneIdentischToleranz AndAlso _Box.MinX > pInSideBox.MinX + ClipPlaneIdentischToleranz AndAlso _Box.MaxY < pInSideBox.MaxY - ClipPlaneIdentischToleranz AndAlso _Box.MinY > pInSideBox.MinY + ClipPlaneIdentischToleranz Then
                                lInOutStatus = AS_InOutStatus.ioAllInside
                            End If
                        End If
                    End If
                End If
                ' Same rule as the Y-flat case, with Z, pBeamMinZ/pBeamMaxZ and their delete
                ' flags.
                If lEdgeIsTouching Then
                    If middlePoint.Z > _Box.MinZ - ClipPlaneIdentischToleranz Then
                        If middlePoint.Z < _Box.MaxZ + ClipPlaneIdentischToleranz Then
                            pSetInbox = False
                        Else
                            If Not pBeamMinZDelete Then
                                AddToSelectedFaceList(pBeamMinZ, Me)
                            End If
                        End If
                    Else
                        If Not pBeamMaxZDelete Then
                            AddToSelectedFaceList(pBeamMaxZ, Me)
                        End If
                    End If
                End If
            End If
        Else
            ' AndAlso binds tighter than OrElse, so this reads (below the box) OrElse (above the
            ' box). Example with pBox.MinX = 0 and tolerance 0.01: a face spanning X −5 to 0.005
            ' is ioOutside, reaching no further than the tolerance past MinX; one spanning −5 to
            ' −1 is ioAllOutside. The first axis that passes, in the order X, Y, Z, decides.
            If _Box.MaxX < pBox.MinX + ClipPlaneIdentischToleranz AndAlso _Box.MinX < pBox.MinX - ClipPlaneIdentischToleranz OrElse _Box.MinX > pBox.MaxX - ClipPlaneIdentischToleranz AndAlso _Box.MaxX > pBox.MaxX + ClipPlaneIdentischToleranz Then
                lInOutStatus = AS_InOutStatus.ioOutside
                If _Box.MaxX < pBox.MinX - ClipPlaneIdentischToleranz OrElse _Box.MinX > pBox.MaxX + ClipPlaneIdentischToleranz Then
                    lInOutStatus = AS_InOutStatus.ioAllOutside
                End If
            ElseIf _Box.MaxY < pBox.MinY + ClipPlaneIdentischToleranz AndAlso _Box.MinY < pBox.MinY - ClipPlaneIdentischToleranz OrElse _Box.MinY > pBox.MaxY - ClipPlaneIdentischToleranz AndAlso _Box.MaxY > pBox.MaxY + ClipPlaneIdentischToleranz Then
                lInOutStatus = AS_InOutStatus.ioOutside
                If _Box.MaxY < pBox.MinY - ClipPlaneIdentischToleranz OrElse _Box.MinY > pBox.MaxY + ClipPlaneIdentischToleranz Then
                    lInOutStatus = AS_InOutStatus.ioAllOutside
                End If
                ' When the touching test held, a face outside in Y sets one delete flag:
                ' pBeamMinYDelete when middlePoint.Y is above its MaxY, otherwise pBeamMaxYDelete.
                ' The flags are ByRef, so they stop later calls from filing faces into the
                ' matching beam list.
                If lEdgeIsTouching Then
                    If middlePoint.Y > _Box.MaxY + ClipPlaneIdentischToleranz Then
                        pBeamMinYDelete = True
                    Else
                        pBeamMaxYDelete = True
                    End If
                End If
            ElseIf _Box.MaxZ < pBox.MinZ + ClipPlaneIdentischToleranz AndAlso _Box.MinZ < pBox.MinZ - ClipPlaneIdentischToleranz OrElse _Box.MinZ > pBox.MaxZ - ClipPlaneIdentischToleranz AndAlso _Box.MaxZ > pBox.MaxZ + ClipPlaneIdentischToleranz Then
                lInOutStatus = AS_InOutStatus.ioOutside
                If _Box.MaxZ < pBox.MinZ - ClipPlaneIdentischToleranz OrElse _Box.MinZ > pBox.MaxZ + ClipPlaneIdentischToleranz Then
                    lInOutStatus = AS_InOutStatus.ioAllOutside
                End If
                If lEdgeIsTouching Then
                    If middlePoint.Z > _Box.MaxZ + ClipPlaneIdentischToleranz Then
                        pBeamMinZDelete = True
                    Else
                        pBeamMaxZDelete = True
                    End If
                End If
            Else
                ' The face overlaps the box on all three axes, so it cannot narrow pInSideBox;
                ' when an inside box exists it is tested against pInSideBox, loosely for ioInside
                ' and strictly for ioAllInside.
                pSetInbox = False
                If pInBoxExists Then
                    If _Box.MaxZ < pInSideBox.MaxZ + ClipPlaneIdentischToleranz AndAlso _Box.MinZ > pInSideBox.MinZ - ClipPlaneIdentischToleranz AndAlso _Box.MaxX < pInSideBox.MaxX + ClipPlaneIdentischToleranz AndAlso _Box.MinX > pInSideBox.MinX - ClipPlaneIdentischToleranz AndAlso _Box.MaxY < pInSideBox.MaxY + ClipPlaneIdentischToleranz AndAlso _Box.MinY > pInSideBox.MinY - ClipPlaneIdentischToleranz Then
                        lInOutStatus = AS_InOutStatus.ioInside
                        If _Box.MaxZ < pInSideBox.MaxZ - ClipPlaneIdentischToleranz AndAlso _Box.MinZ > pInSideBox.MinZ + ClipPlaneIdentischToleranz AndAlso _Box.MaxX < pInSideBox.MaxX - ClipPlaneIdentischToleranz AndAlso _Box.MinX > pInSideBox.MinX + ClipPlaneIdentischToleranz AndAlso _Box.MaxY < pInSideBox.MaxY - ClipPlaneIdentischToleranz AndAlso _Box.MinY > pInSideBox.MinY + ClipPlaneIdentischToleranz Then
                            lInOutStatus = AS_InOutStatus.ioAllInside
                        End If
                    End If
                End If
            End If
        End If
        ' Set for subject faces beyond the box's X range by more than the tolerance, whichever
        ' status branch ran above.
        If pIsSubject AndAlso (_Box.MaxX < pBox.MinX - ClipPlaneIdentischToleranz OrElse _Box.MinX > pBox.MaxX + ClipPlaneIdentischToleranz) Then
            pIsOutsideX = True
        End If
        Return lInOutStatus
    End Function
    Public Sub AddToSelectedFaceList(ByRef pFace0 As AS_Face_vi, pFace As AS_Face_vi)
        ' Appends in constant time: the head's PrevInSelFaceList names the tail, which the new
        ' face replaces. pFace0 is ByRef, so the first append sets the caller's head. There is no
        ' check whether pFace is already in the list.
        If pFace0 Is Nothing Then
            pFace.NextInSelFaceList = Nothing
            pFace.PrevInSelFaceList = pFace
            pFace0 = pFace
        Else
            Dim lFaceLast As AS_Face_vi
            lFaceLast = pFace0.PrevInSelFaceList
            pFace.NextInSelFaceList = Nothing
            pFace.PrevInSelFaceList = lFaceLast
            lFaceLast.NextInSelFaceList = pFace
            pFace0.PrevInSelFaceList = pFace
        End If
    End Sub
    ''' <summary>
    ''' Bestimmt, ob der Schnittpunkt des Strahls von middlePoint mit der Ebene innerhalb der Fläche liegt.
    ''' </summary>
    ''' <param name="middlePoint">Punkt, von dem aus der Strahl ausgeht.</param>
    ''' <param name="pVektor">Vektor, der die Richtung des Strahls bestimmt.</param>
    ''' <param name="pVektorToOutside">True, wenn der Richtungsvektor in Richtung der Normalen zeigt.</param>
    ''' <returns>False, wenn der Strahl parallel zur Ebene liegt oder der Schnittpunkt nicht innerhalb der
    ''' Fläche liegt. True, wenn der Schnittpunkt innerhalb der Fläche liegt.</returns>
    ''' <remarks></remarks>
    Public Function PointIsInside(middlePoint As AS_Point3d, pVektor As AS_Vector3d, ByRef pVektorToOutside As Boolean)
        Dim lProjection As Double
        ' Dot product of the direction with the working normal; a magnitude up to
        ' IdentischToleranz counts as parallel, returns False and leaves pVektorToOutside
        ' unchanged.
        lProjection = pVektor.X * _Normal.X + _
                      pVektor.Y * _Normal.Y + _
                      pVektor.Z * _Normal.Z
        If Math.Abs(lProjection) > IdentischToleranz Then
            If lProjection > 0.0 Then
                pVektorToOutside = True
            Else
                pVektorToOutside = False
            End If
            Dim lIntersectionPoint As AS_Point3d = New AS_Point3d
            ' Hit point of the line through middlePoint along pVektor with the face plane,
            ' computed by IntersectionPoint; a hit behind middlePoint counts as well.
            If Me.IntersectionPoint(middlePoint, pVektor, lIntersectionPoint) Then
                Dim lDeltaX As Double = 0.0, lDeltaY As Double = 0.0, lDeltaZ As Double = 0.0
                ' Two in-plane axes are derived from the normal and the fixed direction (−1, 0,
                ' 0), and the centre of _Box is the 2D origin; if either GetNormalVektor call
                ' returns non-zero the result is False.
                Dim lPointOnPlane1 As Double = 1.0, lPointOnPlane2 As Double = 0.0, lPointOnPlane3 As Double = 0.0
                Dim lIntersectionBoxmiddlePoint As New AS_Point3d((_Box.MaxX + _Box.MinX) / 2.0, (_Box.MaxY + _Box.MinY) / 2.0, (_Box.MaxZ + _Box.MinZ) / 2.0)
                If GetNormalVektor(_Normal.X, _Normal.Y, _Normal.Z, 0.0, 0.0, 0.0, -lPointOnPlane1, -lPointOnPlane2, -lPointOnPlane3, _
                        lDeltaX, lDeltaY, lDeltaZ, IdentischToleranz) = 0 Then
                    Dim lPlaneVektor As New AS_Vector3d(lDeltaX, lDeltaY, lDeltaZ)
                    If GetNormalVektor(_Normal.X, _Normal.Y, _Normal.Z, 0.0, 0.0, 0.0, lPlaneVektor.X, lPlaneVektor.Y, lPlaneVektor.Z, _
                            lDeltaX, lDeltaY, lDeltaZ, IdentischToleranz) = 0 Then
                        Dim lPointOniBoxPlaneVektor As New AS_Vector3d(lDeltaX, lDeltaY, lDeltaZ)
                        Dim lOnPlaneVektor As Double = TransformBy(lIntersectionBoxmiddlePoint, lPointOniBoxPlaneVektor, lIntersectionPoint.X, lIntersectionPoint.Y, lIntersectionPoint.Z)
                        Dim lOnPlaneRightAngleVektor As Double = TransformBy(lIntersectionBoxmiddlePoint, lPlaneVektor, lIntersectionPoint.X, lIntersectionPoint.Y, lIntersectionPoint.Z)
                        Dim lVertex2d0 As Vertex = Nothing
                        ' (lPX, lPY) is the hit point in that 2D frame; every polygon edge is
                        ' mapped the same way in the loop below.
                        Dim lX1 As Double = 0.0, lY1 As Double = 0.0, lPX As Double = lOnPlaneVektor, lPY As Double = lOnPlaneRightAngleVektor
                        Dim lX2 As Double = 0.0, lY2 As Double = 0.0, lLeft As Double = 0.0, lRight As Double = 0.0, lSchnittPunktY As Double = 0.0
                        Dim lLinkerSchnittpunkte As Integer = 0, lVertixCount As Integer = 0, lInsideVertix As Boolean = False

                        _CurrPolygon = _Polygon0
                        ' Even-odd test over outlines and holes together: a hole that contains the
                        ' point adds a second crossing and makes the count even. A point on any
                        ' edge, by PointIsOnLine with ClipPlaneIdentischToleranz, ends that
                        ' polygon's walk and forces the result False.
                        For lPolygonCounter As Integer = 0 To _Count - 1
                            lVertex2d0 = _CurrPolygon.Vertex0
                            For lVertexCounter As Integer = 0 To _CurrPolygon.Count - 1
                                lX1 = TransformBy(lIntersectionBoxmiddlePoint, lPointOniBoxPlaneVektor, lVertex2d0.X, lVertex2d0.Y, lVertex2d0.Z)
                                lY1 = TransformBy(lIntersectionBoxmiddlePoint, lPlaneVektor, lVertex2d0.X, lVertex2d0.Y, lVertex2d0.Z)
                                lVertex2d0 = lVertex2d0.Next
                                lX2 = TransformBy(lIntersectionBoxmiddlePoint, lPointOniBoxPlaneVektor, lVertex2d0.X, lVertex2d0.Y, lVertex2d0.Z)
                                lY2 = TransformBy(lIntersectionBoxmiddlePoint, lPlaneVektor, lVertex2d0.X, lVertex2d0.Y, lVertex2d0.Z)
                                If PointIsOnLine(lY1, lX1, lY2, lX2, lPY, lPX, ClipPlaneIdentischToleranz) Then
                                    lInsideVertix = True
                                    Exit For
                                End If
                                lLeft = lX1
                                lRight = lX2
                                If lX1 > lX2 Then
                                    lLeft = lX2
                                    lRight = lX1
                                End If
                                ' An edge counts only when lPX lies in the half-open range (left,
                                ' right], so a vertex shared by two edges is counted once; an edge
                                ' with exactly equal X ends has an empty range and is skipped.
                                If lPX > lLeft AndAlso lPX <= lRight Then
                                    lSchnittPunktY = 0.0
                                    If Math.Abs(lX1 - lX2) < IdentischToleranz Then
                                        lSchnittPunktY = (lY1 + lY2) / 2.0
                                    Else
                                        ' Y of the edge at lPX by linear interpolation; crossings
                                        ' above the point are counted. Example: square (0,0),
                                        ' (4,0), (4,4), (0,4) and point (2,1): the bottom edge
                                        ' gives Y 0, not above; the top edge gives 4, above; the
                                        ' vertical edges are skipped. One crossing is odd, so the
                                        ' point is inside.
                                        lSchnittPunktY = lY1 + (lY2 - lY1) * (lPX - lX1) / (lX2 - lX1)
                                    End If
                                    If lPY < lSchnittPunktY Then
                                        lLinkerSchnittpunkte += 1
                                    End If
                                End If
                            Next
                            _CurrPolygon = _CurrPolygon.Next
                        Next
                        If lLinkerSchnittpunkte Mod 2 = 1 AndAlso Not lInsideVertix Then Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Schnittpunkt des Strahls mit der Ebene bestimmen.
    ''' </summary>
    ''' <param name="pPoint">Anfangspunkt des Strahls.</param>
    ''' <param name="pVektor">Vektor, der die Richtung festlegt.</param>
    ''' <param name="pIntersectionPoint">Variable, in die der Schnittpunkt eingetragen wird.</param>
    ''' <returns>True, wenn ein Schnittpunkt mit der Ebene gefunden wurde, False, wenn der Strahl parallel 
    ''' zur Ebene liegt.</returns>
    ''' <remarks></remarks>
    Public Function IntersectionPoint(pPoint As AS_Point3d, pVektor As AS_Vector3d, pIntersectionPoint As AS_Point3d) As Boolean
        ' The plane is taken through the first vertex of the first polygon with the working
        ' normal, so without that vertex the result is False.
        If Not _Polygon0 Is Nothing AndAlso Not _Polygon0.Vertex0 Is Nothing Then
            Dim lDenominator As Double, lDenominator2 As Double, lPointX As Double, lPointY As Double, lPointZ As Double
            'Endpunkt des Strahls.
            lPointX = pPoint.X + pVektor.X
            lPointY = pPoint.Y + pVektor.Y
            lPointZ = pPoint.Z + pVektor.Z

            'Abstände von Anfangs- und Endpunkt zur Ebene.
            lDenominator = (_Polygon0.Vertex0.X - pPoint.X) * _Normal.X + (_Polygon0.Vertex0.Y - pPoint.Y) * _Normal.Y + (_Polygon0.Vertex0.Z - pPoint.Z) * _Normal.Z
            ' The two values are the signed offsets of the plane point from the start A and the
            ' end B = A + pVektor along the normal, and the hit is A + t·pVektor with t = d1 / (d1
            ' − d2). Example: plane z = 0 through the origin with normal (0,0,1), A = (1,1,2),
            ' pVektor (0,0,−1): d1 = −2, d2 = −1, t = 2, hit (1,1,0). t is not limited, so a hit
            ' behind A is returned too.
            lDenominator2 = (_Polygon0.Vertex0.X - lPointX) * _Normal.X + (_Polygon0.Vertex0.Y - lPointY) * _Normal.Y + (_Polygon0.Vertex0.Z - lPointZ) * _Normal.Z

            ' A difference up to IdentischToleranz means the direction runs parallel to the plane,
            ' and no point is written.
            If Math.Abs(lDenominator - lDenominator2) > IdentischToleranz Then
                pIntersectionPoint.X = pPoint.X + (lPointX - pPoint.X) * lDenominator / (lDenominator - lDenominator2)
                pIntersectionPoint.Y = pPoint.Y + (lPointY - pPoint.Y) * lDenominator / (lDenominator - lDenominator2)
                pIntersectionPoint.Z = pPoint.Z + (lPointZ - pPoint.Z) * lDenominator / (lDenominator - lDenominator2)
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Fügt Strecken durch den Schnitt zwischen den Ebenen Me und pFace hinzu.
    ''' </summary>
    ''' <param name="pFace">Face der Ebene, die mit der Ebene Me geschnitten oder verglichen wird.</param>
    ''' <param name="pBothsides">True, wenn sowohl Me zu pFace als auch pFace zu Me geprüft werden soll.</param>
    ''' <param name="pBoolVertex0">Der Startvertex aller Vertizes für die boolesche Operation.</param>
    ''' <param name="pBoolX0">Der Start aller X-Positionen für die boolesche Operation.</param>
    ''' <param name="pBoolStrecke0">Die Startstrecke der booleschen Operation.</param>
    ''' <param name="pBoolLinie0">Die Startlinie aller Schnittlinien.</param>
    ''' <param name="pCurrLinie">Die letzte hinzugefügte Linie.</param>
    ''' <param name="pPlaneToleranz">Toleranz.</param>
    ''' <remarks></remarks>
    Public Sub Intercept(ByVal pFace As AS_Face_vi, ByVal pBothsides As Boolean, ByRef pBoolVertex0 As AS_BoolVertex2d, ByRef pBoolX0 As AS_BoolX, ByRef pBoolStrecke0 As AS_BoolStrecke, ByRef pHoleStrecke0 As AS_BoolStrecke, _
                        ByRef pBoolLinie0 As AS_BoolLinie, ByRef pCurrLinie As AS_BoolLinie, ByVal pClipTyp As AS_ClipType, ByVal pRunsCount As Integer, ByVal pPlaneToleranz As Double)
        Dim lThisStartX As Double, lThisStartY As Double, lThisStartZ As Double
        Dim lAngleZ As Double, lAngleY As Double
        Dim lParaType As AS_ParallelType
        Dim lThisX As Double = 0.0, lThisY As Double = 0.0, lThisZ As Double = 0.0
        ' Both faces need a first polygon of at least three vertices; GetStartPoint also fetches
        ' pFace's plane point into lThis.
        If _Polygon0 Is Nothing OrElse _Polygon0.Count <= 2 OrElse _Polygon0.Vertex0 Is Nothing OrElse Not pFace.GetStartPoint(lThisX, lThisY, lThisZ) Then Exit Sub
        lThisStartX = _Polygon0.Vertex0.X
        lThisStartY = _Polygon0.Vertex0.Y
        lThisStartZ = _Polygon0.Vertex0.Z
        lParaType = AS_ParallelType.paIntersection
        ' lAngleZ and lAngleY are Distance3d from this normal to the other normal and to its
        ' reverse; below ParallelToleranz either way the planes are parallel. They count as one
        ' plane when the start points differ by less than ClipPlaneIdentischToleranz along this
        ' normal, split into paSameNormal or paOtherNormal by which distance is smaller.
        lAngleZ = Distance3d(_Normal.X, _Normal.Y, _Normal.Z, pFace.NormalX, pFace.NormalY, pFace.NormalZ)
        lAngleY = Distance3d(_Normal.X, _Normal.Y, _Normal.Z, -pFace.NormalX, -pFace.NormalY, -pFace.NormalZ)
        If lAngleZ < ParallelToleranz OrElse lAngleY < ParallelToleranz Then
            Dim lProjection As Double
            lParaType = AS_ParallelType.paParallel
            lProjection = (lThisStartX - lThisX) * _Normal.X + _
                          (lThisStartY - lThisY) * _Normal.Y + _
                          (lThisStartZ - lThisZ) * _Normal.Z
            If Math.Abs(lProjection) < ClipPlaneIdentischToleranz Then
                If lAngleZ < lAngleY Then
                    lParaType = AS_ParallelType.paSameNormal
                Else
                    lParaType = AS_ParallelType.paOtherNormal
                End If
            End If
        End If
        ' Parallel planes that lie apart produce nothing; the If has an empty body for that case.
        If lParaType = AS_ParallelType.paParallel Then
        Else
            ' Lines cut from pFace are added to this face; with pBothsides the roles are swapped
            ' so that pFace also receives the lines cut from this face. Both calls share the same
            ' list heads.
            Intersect(Me, lThisStartX, lThisStartY, lThisStartZ, pFace, lThisX, lThisY, lThisZ, lParaType, pBoolVertex0, pBoolStrecke0, pBoolX0, pHoleStrecke0, pBoolLinie0, pCurrLinie, pClipTyp, pRunsCount, pPlaneToleranz)
            If pBothsides Then
                Intersect(pFace, lThisX, lThisY, lThisZ, Me, lThisStartX, lThisStartY, lThisStartZ, lParaType, pBoolVertex0, pBoolStrecke0, pBoolX0, pHoleStrecke0, pBoolLinie0, pCurrLinie, pClipTyp, pRunsCount, pPlaneToleranz)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Bestimmt die Schnittlinie der Ebene pThisFace mit der Fläche pThatFace und fügt die Abschnitte,
    ''' die innerhalb der Polygone von pThatFace liegen, als Linien zu pThisFace hinzu. Bei Flächen in 
    ''' derselben Ebene werden die Flächen einander zugeordnet.
    ''' </summary>
    ''' <param name="pThisFace">Face, der die Schnittlinien zugefügt werden.</param>
    ''' <param name="pThisStartX">X-Koordinate eines Punkts der Ebene pThisFace</param>
    ''' <param name="pThisStartY">Y-Koordinate eines Punkts der Ebene pThisFace</param>
    ''' <param name="pThisStartZ">Z-Koordinate eines Punkts der Ebene pThisFace</param>
    ''' <param name="pThatFace">Face, die mit der Ebene pThisFace geschnitten wird.</param>
    ''' <param name="pThatStartX">X-Koordinate eines Punkts der Ebene pThatFace</param>
    ''' <param name="pThatStartY">Y-Koordinate eines Punkts der Ebene pThatFace</param>
    ''' <param name="pThatStartZ">Z-Koordinate eines Punkts der Ebene pThatFace</param>
    ''' <param name="pParaType">Lage der Ebenen zueinander.</param>
    ''' <param name="pPlaneToleranz">Toleranz.</param>
    ''' <remarks></remarks>
    Public Sub Intersect(ByVal pThisFace As AS_Face_vi, ByVal pThisStartX As Double, ByVal pThisStartY As Double, ByVal pThisStartZ As Double, _
                         ByVal pThatFace As AS_Face_vi, ByVal pThatStartX As Double, ByVal pThatStartY As Double, ByVal pThatStartZ As Double, _
                         ByVal pParaType As AS_ParallelType, ByRef pBoolVertex0 As AS_BoolVertex2d, ByRef pBoolStrecke0 As AS_BoolStrecke, ByRef pBoolX0 As AS_BoolX, ByRef pHoleStrecke0 As AS_BoolStrecke, _
                         ByRef pBoolLinie0 As AS_BoolLinie, ByRef pCurrLinie As AS_BoolLinie, ByVal pClipTyp As AS_ClipType, ByVal pRunsCount As Integer, ByVal pPlaneToleranz As Double)
        Dim lCosphi As Double
        Dim lLineX As Double, lLineY As Double, lLineZ As Double
        Dim lQuerX As Double, lQuerY As Double, lQuerZ As Double
        Dim lStartProjection As Double, lEndProjection As Double
        Dim lEdgeIsRounded As Boolean
        Dim lThatBeamStartX As Double, lThatBeamStartY As Double, lThatBeamStartZ As Double
        Dim lThatBeamEndX As Double, lThatBeamEndY As Double, lThatBeamEndZ As Double
        Dim lStreckeFound As Boolean
        Dim lVertexCount As Integer
        Dim lAddToHoles As Boolean
        Dim lPolygonIsHole As Boolean
        Dim lNewVertex2d As AS_BoolVertex2d
        Dim lEndX As Double, lEndY As Double, lEndZ As Double
        Dim lTouchX As Double, lTouchY As Double, lTouchZ As Double
        Dim lLaengs As Double, lQuer As Double
        Dim lStartVertex As AS_BoolVertex2d
        Dim lStartX As Double, lStartY As Double, lStartZ As Double
        Dim lStreckenCounter As Integer
        Dim lFaktorMultiplier As Double
        Dim lPolygonVertexCount As Integer
        Dim lVertexX As Double, lVertexY As Double, lVertexZ As Double
        Dim lCrosses As Boolean, lIsInside As Boolean
        Dim lBoolX As AS_BoolX
        Dim lBoolStrecke As AS_BoolStrecke
        ' paIntersection cuts the two planes; the coplanar cases only record partner faces for
        ' Process.
        Select Case pParaType
            Case AS_ParallelType.paIntersection
                lLineX = 0.0 : lLineY = 0.0 : lLineZ = 0.0
                lQuerX = 0.0 : lQuerY = 0.0 : lQuerZ = 0.0
                lCosphi = 0.0
                ' lLine is derived from both normals and lQuer from lLine and pThatFace's normal;
                ' the code below uses lLine as the direction of the cut line and lQuer as the
                ' cross direction within pThatFace's plane. If either call returns non-zero,
                ' nothing is added.
                If GetNormalVektor(pThisFace.NormalX, pThisFace.NormalY, pThisFace.NormalZ, 0.0, 0.0, 0.0, pThatFace.NormalX, pThatFace.NormalY, pThatFace.NormalZ, lLineX, lLineY, lLineZ, IdentischToleranz) = 0 AndAlso _
                   GetNormalVektor(lLineX, lLineY, lLineZ, 0.0, 0.0, 0.0, pThatFace.NormalX, pThatFace.NormalY, pThatFace.NormalZ, lQuerX, lQuerY, lQuerZ, IdentischToleranz) = 0 Then
                    lEdgeIsRounded = False
                    ' Lines between faces whose normals are closer than EdgeIsRoundedValue are
                    ' flagged as rounded edges.
                    If Distance3d(pThisFace.NormalX, pThisFace.NormalY, pThisFace.NormalZ, pThatFace.NormalX, pThatFace.NormalY, pThatFace.NormalZ) < EdgeIsRoundedValue Then
                        lEdgeIsRounded = True
                    End If
                    lCosphi = lQuerX * pThisFace.NormalX + lQuerY * pThisFace.NormalY + lQuerZ * pThisFace.NormalZ
                    ' lCosphi is lQuer dotted with this face's normal. When it is positive both
                    ' directions are reversed, so afterwards lQuer never points the way this
                    ' normal points, and the sign of a vertex's lQuer coordinate tells which side
                    ' of this face's plane the vertex lies on.
                    If lQuerX * pThisFace.NormalX + lQuerY * pThisFace.NormalY + lQuerZ * pThisFace.NormalZ > 0.0 Then
                        'Die Richtungsvektoren werden umgekehrt.
                        lLineX = -lLineX
                        lLineY = -lLineY
                        lLineZ = -lLineZ
                        lQuerX = -lQuerX
                        lQuerY = -lQuerY
                        lQuerZ = -lQuerZ
                    End If
                    'Ein Strahl in der Ebene pThatFace quer zur Schnittlinie.
                    lThatBeamStartX = pThatStartX
                    lThatBeamStartY = pThatStartY
                    lThatBeamStartZ = pThatStartZ
                    lThatBeamEndX = lThatBeamStartX + lQuerX
                    lThatBeamEndY = lThatBeamStartY + lQuerY
                    lThatBeamEndZ = lThatBeamStartZ + lQuerZ
                    lStreckeFound = False
                    ' Offsets of the beam's start and end from this face's plane along its normal,
                    ' measured from pThisStart.
                    lStartProjection = TransformBy(pThisStartX, pThisStartY, pThisStartZ, pThisFace.NormalX, pThisFace.NormalY, pThisFace.NormalZ, lThatBeamStartX, lThatBeamStartY, lThatBeamStartZ)
                    lEndProjection = TransformBy(pThisStartX, pThisStartY, pThisStartZ, pThisFace.NormalX, pThisFace.NormalY, pThisFace.NormalZ, lThatBeamEndX, lThatBeamEndY, lThatBeamEndZ)
                    ' If the offsets barely differ, the beam runs parallel to this plane and
                    ' nothing is added. Otherwise the touch point is start + (end − start)·s / (s
                    ' − e): for s = 3 and e = 1 the factor is 1.5, one and a half lQuer lengths
                    ' from the start.
                    If Math.Abs(lStartProjection - lEndProjection) > ClipPlaneIdentischToleranz Then
                        'Der Schnittpunkt des Strahls mit der Ebene pThisFace liegt auf der Schnittlinie.
                        lTouchX = lThatBeamStartX + (lThatBeamEndX - lThatBeamStartX) * lStartProjection / (lStartProjection - lEndProjection)
                        lTouchY = lThatBeamStartY + (lThatBeamEndY - lThatBeamStartY) * lStartProjection / (lStartProjection - lEndProjection)
                        lTouchZ = lThatBeamStartZ + (lThatBeamEndZ - lThatBeamStartZ) * lStartProjection / (lStartProjection - lEndProjection)
                        ' The touch point is the 2D origin from here on: lLaengs is measured along
                        ' lLine and lQuer across it.
                        lVertexX = 0.0 : lVertexY = 0.0 : lVertexZ = 0.0
                        lVertexCount = 0
                        lPolygonIsHole = False
                        lLaengs = 0.0 : lQuer = 0.0
                        lPolygonVertexCount = 0
                        lStartVertex = Nothing
                        lNewVertex2d = Nothing
                        lStartX = 0.0 : lStartY = 0.0 : lStartZ = 0.0
                        lEndX = 0.0 : lEndY = 0.0 : lEndZ = 0.0
                        lStreckenCounter = 0
                        ' lAddToHoles picks the side a polygon walk starts from and which
                        ' crossings count: True starts from a vertex with lQuer above the
                        ' tolerance, False from one below the negative tolerance.
                        lAddToHoles = True
                        Select Case pClipTyp
                            Case AS_ClipType.ctUnion
                                lAddToHoles = False
                            Case AS_ClipType.ctIntersection
                                lAddToHoles = True
                            Case AS_ClipType.ctDifference
                                If pThisFace.FaceTyp = Typ.Subject Then
                                    lAddToHoles = True
                                Else
                                    lAddToHoles = False
                                End If
                        End Select
                        ' When |cos φ| lies between MatheToleranz and 0.1 the side tolerance is
                        ' scaled by 1/|cos φ|, so cos φ = 0.05 widens it twenty times. Since lQuer
                        ' dotted with this normal equals cos φ, one unit along lQuer moves a point
                        ' only cos φ along this normal, and the widened band keeps a similar
                        ' offset from this plane.
                        lFaktorMultiplier = 1.0
                        If Math.Abs(lCosphi) < 0.1 AndAlso Math.Abs(lCosphi) > MatheToleranz Then
                            lFaktorMultiplier = Math.Abs(1.0 / lCosphi)
                        End If
                        If pThatFace.PopPolygon0 Then
                            ' The segment list is cleared once per call, so stretches from all
                            ' outlines of pThatFace add up; the vertex and X lists are cleared per
                            ' polygon below.
                            ClearStrecken(pBoolStrecke0)
                            lStreckenCounter = 0
                            lStreckeFound = False
                            For lPolygonCounter As Integer = 0 To pThatFace.Count - 1
                                ' Each pass handles one polygon of pThatFace, read through that
                                ' face's own cursors, so pThatFace must not be walked elsewhere
                                ' meanwhile.
                                pThatFace.PopPolygonNext(lVertexCount, lPolygonIsHole)
                                ClearVertices(pBoolVertex0)
                                ClearXes(pBoolX0)
                                lPolygonVertexCount = 0
                                If lPolygonIsHole Then
                                    ClearStrecken(pHoleStrecke0)
                                End If
                                lStartVertex = Nothing
                                pThatFace.PopO(lVertexX, lVertexY, lVertexZ)
                                For lVertexCounter As Integer = 0 To lVertexCount - 1
                                    ' Each vertex becomes (lLaengs, lQuer) relative to the touch
                                    ' point and is appended to the pooled bool-vertex ring; the
                                    ' first vertex lying clearly on the starting side, beyond the
                                    ' scaled tolerance, becomes lStartVertex.
                                    lLaengs = TransformBy(lTouchX, lTouchY, lTouchZ, lLineX, lLineY, lLineZ, lVertexX, lVertexY, lVertexZ)
                                    lQuer = TransformBy(lTouchX, lTouchY, lTouchZ, lQuerX, lQuerY, lQuerZ, lVertexX, lVertexY, lVertexZ)
                                    lNewVertex2d = AddVertex(pBoolVertex0, pBoolVertex0, False, lLaengs, lQuer, False, False)
                                    lPolygonVertexCount += 1
                                    If lStartVertex Is Nothing Then
                                        If lAddToHoles Then
                                            If lQuer > pPlaneToleranz * lFaktorMultiplier Then
                                                lStartVertex = lNewVertex2d
                                            End If
                                        Else
                                            If lQuer < -pPlaneToleranz * lFaktorMultiplier Then
                                                lStartVertex = lNewVertex2d
                                            End If
                                        End If
                                    End If
                                    pThatFace.PopNext(lVertexX, lVertexY, lVertexZ)
                                Next
                                'Wenn kein Vertex auf der geforderten Seite liegt, muss das Polygon nicht bearbeitet werden.
                                If lStartVertex Is Nothing Then Continue For
                                ' The walk begins after lStartVertex and takes Count − 1 steps.
                                ' Entering: a vertex at or past the threshold whose predecessor is
                                ' on the starting side records where that edge crosses lQuer = 0.
                                ' Leaving: such a vertex whose successor is back on the starting
                                ' side records where the next edge crosses. Each run of vertices
                                ' off the starting side adds two X values, and one vertex may
                                ' enter and leave in the same step.
                                lIsInside = False
                                lCrosses = False
                                lNewVertex2d = lStartVertex.Next
                                For lVertexCounter As Integer = 1 To lPolygonVertexCount - 1
                                    lCrosses = False
                                    If Not lIsInside Then
                                        lCrosses = False
                                        If lAddToHoles Then
                                            If lNewVertex2d.Y <= pPlaneToleranz * lFaktorMultiplier AndAlso lNewVertex2d.Prev.Y > pPlaneToleranz * lFaktorMultiplier Then
                                                lCrosses = True
                                            End If
                                        Else
                                            If lNewVertex2d.Y >= -pPlaneToleranz * lFaktorMultiplier AndAlso lNewVertex2d.Prev.Y < -pPlaneToleranz * lFaktorMultiplier Then
                                                lCrosses = True
                                            End If
                                        End If
                                        If lCrosses Then
                                            lIsInside = Not lIsInside
                                            lStartX = GetX(lNewVertex2d.X, lNewVertex2d.Y, lNewVertex2d.Prev.X, lNewVertex2d.Prev.Y)
                                            AddX(pBoolX0, lStartX)
                                        End If
                                    End If
                                    If lIsInside Then
                                        lCrosses = False
                                        If lAddToHoles Then
                                            If lNewVertex2d.Y <= pPlaneToleranz * lFaktorMultiplier AndAlso lNewVertex2d.Next.Y > pPlaneToleranz * lFaktorMultiplier Then
                                                lCrosses = True
                                            End If
                                        Else
                                            If lNewVertex2d.Y >= -pPlaneToleranz * lFaktorMultiplier AndAlso lNewVertex2d.Next.Y < -pPlaneToleranz * lFaktorMultiplier Then
                                                lCrosses = True
                                            End If
                                        End If
                                        If lCrosses Then
                                            lIsInside = Not lIsInside
                                            lEndX = GetX(lNewVertex2d.X, lNewVertex2d.Y, lNewVertex2d.Next.X, lNewVertex2d.Next.Y)
                                            AddX(pBoolX0, lEndX)
                                        End If
                                    End If
                                    lNewVertex2d = lNewVertex2d.Next
                                Next
                                ' AddX keeps the X list ascending, so consecutive pairs (first and
                                ' second, third and fourth, …) are the stretches of the cut line
                                ' inside this polygon. Outline stretches go to pBoolStrecke0, hole
                                ' stretches to pHoleStrecke0; an odd last value stays unpaired.
                                lBoolX = pBoolX0
                                lIsInside = False
                                Do While Not lBoolX Is Nothing
                                    If Not lIsInside Then
                                        lStartX = lBoolX.X
                                    Else
                                        lEndX = lBoolX.X
                                        If Not lPolygonIsHole Then
                                            AddStrecke(pBoolStrecke0, lStartX, lEndX)
                                            lStreckenCounter += 1
                                        Else
                                            AddStrecke(pHoleStrecke0, lStartX, lEndX)
                                            lStreckenCounter += 1
                                        End If
                                        lStreckeFound = True
                                    End If
                                    lIsInside = Not lIsInside
                                    lBoolX = lBoolX.Next
                                Loop
                                ' Stretches from one polygon are merged when there are several. A
                                ' hole's stretches are then subtracted from the outline stretches
                                ' gathered so far and the hole list is emptied, so a hole only
                                ' cuts outlines that come before it in the chain, the order
                                ' SortHoles produces.
                                If Not lPolygonIsHole Then
                                    If lStreckenCounter > 1 Then
                                        CleanUeberlappungen(pBoolStrecke0)
                                    End If
                                    lStreckenCounter = 0
                                Else
                                    If lStreckenCounter > 1 Then
                                        CleanUeberlappungen(pHoleStrecke0)
                                    End If
                                    If lStreckenCounter > 0 Then
                                        StreckenAbziehen(pBoolStrecke0, pHoleStrecke0)
                                        ClearStrecken(pHoleStrecke0)
                                    End If
                                    lStreckenCounter = 0
                                End If
                            Next

                            ' Each remaining stretch [StartL, EndL] along lLine becomes a 3D line
                            ' from touch + StartL·lLine to touch + EndL·lLine; with touch (0,0,0),
                            ' lLine (1,0,0) and [2, 5] that is (2,0,0) to (5,0,0).
                            If lStreckeFound Then
                                lBoolStrecke = pBoolStrecke0
                                Do While Not lBoolStrecke Is Nothing
                                    lStartX = lTouchX + lBoolStrecke.StartL * lLineX
                                    lStartY = lTouchY + lBoolStrecke.StartL * lLineY
                                    lStartZ = lTouchZ + lBoolStrecke.StartL * lLineZ
                                    lEndX = lTouchX + lBoolStrecke.EndL * lLineX
                                    lEndY = lTouchY + lBoolStrecke.EndL * lLineY
                                    lEndZ = lTouchZ + lBoolStrecke.EndL * lLineZ
                                    ' pThisFace.FaceLinie0 is a property passed ByRef: Visual
                                    ' Basic copies it into a temporary and assigns it back through
                                    ' the setter after the call, which is how a new list head
                                    ' reaches that face.
                                    AddLinie(pBoolLinie0, pCurrLinie, pThisFace.FaceLinie0, _
                                            lStartX, lStartY, lStartZ, _
                                            lEndX, lEndY, lEndZ, lEdgeIsRounded)
                                    lBoolStrecke = lBoolStrecke.Next
                                Loop
                            End If
                        End If
                    End If
                End If
            Case AS_ParallelType.paSameNormal
                ' Coplanar faces with the same normal matter only for a difference: when their
                ' boxes overlap, pThisFace records pThatFace if pThisFace is a clip face, and
                ' otherwise pThatFace records pThisFace.
                If pClipTyp = AS_ClipType.ctDifference Then
                    If BoxesIntersept(pThisFace, pThatFace) Then
                        If pThisFace.FaceTyp = Typ.Clip Then
                            pThisFace.AddSamePlaneFace(pThatFace)
                        Else
                            pThatFace.AddSamePlaneFace(pThisFace)
                        End If
                    End If
                End If
            Case AS_ParallelType.paOtherNormal
                ' Opposite normals in one plane matter only for a union, with the same recording
                ' rule.
                If pClipTyp = AS_ClipType.ctUnion Then
                    If BoxesIntersept(pThisFace, pThatFace) Then
                        If pThisFace.FaceTyp = Typ.Clip Then
                            pThisFace.AddSamePlaneFace(pThatFace)
                        Else
                            pThatFace.AddSamePlaneFace(pThisFace)
                        End If
                    End If
                End If
        End Select
    End Sub
    Private Function BoxesIntersept(pThisFace As AS_Face_vi, pThatFace As AS_Face_vi) As Boolean
        ' Overlap on all three axes with ClipPlaneIdentischToleranz of slack, so boxes that touch
        ' or leave a gap below the tolerance count as overlapping: with tolerance 0.01, MaxX 5
        ' against MinX 5.005 passes.
        If pThisFace.BoxMaxX > pThatFace.BoxMinX - ClipPlaneIdentischToleranz AndAlso _
           pThisFace.BoxMinX < pThatFace.BoxMaxX + ClipPlaneIdentischToleranz AndAlso _
           pThisFace.BoxMaxY > pThatFace.BoxMinY - ClipPlaneIdentischToleranz AndAlso _
           pThisFace.BoxMinY < pThatFace.BoxMaxY + ClipPlaneIdentischToleranz AndAlso _
           pThisFace.BoxMaxZ > pThatFace.BoxMinZ - ClipPlaneIdentischToleranz AndAlso _
           pThisFace.BoxMinZ < pThatFace.BoxMaxZ + ClipPlaneIdentischToleranz Then
            Return True
        End If
        Return False
    End Function
    Public Sub StreckenAbziehen(ByRef pBoolStrecke0 As AS_BoolStrecke, ByRef pHoleStrecke0 As AS_BoolStrecke)
        Dim lHoleStrecke As AS_BoolStrecke

        ' A head whose Prev is Nothing is an emptied list, and then nothing is subtracted.
        ' Otherwise each hole stretch in turn is cut out of every outline stretch.
        If pBoolStrecke0.Prev Is Nothing OrElse pHoleStrecke0.Prev Is Nothing Then
        Else
            lHoleStrecke = Nothing
            lHoleStrecke = pHoleStrecke0
            Do While Not lHoleStrecke Is Nothing
                StreckeAbziehen(pBoolStrecke0, lHoleStrecke.StartL, lHoleStrecke.EndL)
                lHoleStrecke = lHoleStrecke.Next
            Loop
        End If
    End Sub
    Public Function GetX(ByVal p1X As Double, ByVal P1Y As Double, ByVal p2X As Double, ByVal p2Y As Double) As Double
        Dim lProduktFaktor As Double
        Dim lNenner As Double
        ' X where the segment from (p1X, P1Y) to (p2X, p2Y) crosses Y = 0, by linear
        ' interpolation; a nearly horizontal segment yields p1X. Example: (2, 3) to (6, −1) gives
        ' the factor 3/4 and X = 2 + 4·0.75 = 5.
        lNenner = (P1Y - p2Y)
        If Math.Abs(lNenner) < MatheToleranz Then
            Return p1X
        Else
            lProduktFaktor = (P1Y) / lNenner
            Return p1X - (p1X - p2X) * lProduktFaktor
        End If
    End Function
    Public Function GetStartPoint(ByRef pX As Double, ByRef pY As Double, ByRef pZ As Double) As Boolean
        ' Plane point used by Intercept, Process and SortHoles: the working coordinates of the
        ' first vertex of the first polygon, given only when that polygon has more than two
        ' vertices.
        If Not _Polygon0 Is Nothing AndAlso _Polygon0.Count > 2 AndAlso Not _Polygon0.Vertex0 Is Nothing Then
            pX = _Polygon0.Vertex0.X
            pY = _Polygon0.Vertex0.Y
            pZ = _Polygon0.Vertex0.Z
            Return True
        End If
        Return False
    End Function
    Public Sub AddLinie(ByRef pBoolLinie0 As AS_BoolLinie, ByRef pCurrLinie As AS_BoolLinie, ByRef pFaceLinie0 As AS_BoolLinie, _
                        ByVal pStartX As Double, ByVal pStartY As Double, ByVal pStartZ As Double, _
                        ByVal pEndX As Double, ByVal pEndY As Double, ByVal pEndZ As Double, ByVal pEdgeIsRounded As Boolean)
        Dim lNextBoolLinie As AS_BoolLinie, lPrevBoolLinie As AS_BoolLinie
        ' Lines shorter than IdentischToleranz are dropped.
        If Distance3d(pStartX, pStartY, pStartZ, pEndX, pEndY, pEndZ) < IdentischToleranz Then
            Exit Sub
        End If
        ' pBoolLinie0 heads a pool of line objects chained by OrigNext/OrigPrev, and pCurrLinie is
        ' the last pool node used; the caller sets pCurrLinie to Nothing to reuse the pool from
        ' its head. Each line used is also appended to pFaceLinie0's Next/Prev list, whose head's
        ' Prev names the tail. Here the pool is empty, so a new node heads both lists.
        If pBoolLinie0 Is Nothing Then
            pBoolLinie0 = New AS_BoolLinie(pStartX, pStartY, pStartZ, pEndX, pEndY, pEndZ, pEdgeIsRounded)
            pBoolLinie0.OrigPrev = pBoolLinie0
            pBoolLinie0.OrigNext = Nothing
            pCurrLinie = pBoolLinie0
            pFaceLinie0 = pCurrLinie
            pFaceLinie0.Prev = pFaceLinie0
            pFaceLinie0.Next = Nothing
        ElseIf pCurrLinie Is Nothing Then
            ' A new round: the pool head is overwritten with this line and appended to the face
            ' list.
            pBoolLinie0.Change(pStartX, pStartY, pStartZ, pEndX, pEndY, pEndZ, pEdgeIsRounded)
            pCurrLinie = pBoolLinie0
            If pFaceLinie0 Is Nothing Then
                pFaceLinie0 = pCurrLinie
                pFaceLinie0.Prev = pFaceLinie0
                pFaceLinie0.Next = Nothing
            Else
                lNextBoolLinie = pFaceLinie0.Prev
                pCurrLinie.Next = Nothing
                pCurrLinie.Prev = lNextBoolLinie
                lNextBoolLinie.Next = pCurrLinie
                pFaceLinie0.Prev = pCurrLinie
            End If
        Else
            ' The next pool node is reused through Change when one exists; otherwise a new node is
            ' created and becomes the pool's OrigPrev tail.
            If pCurrLinie.OrigNext Is Nothing Then
                lPrevBoolLinie = pCurrLinie
                pCurrLinie = New AS_BoolLinie(pStartX, pStartY, pStartZ, pEndX, pEndY, pEndZ, pEdgeIsRounded)
                pCurrLinie.OrigNext = Nothing
                pCurrLinie.OrigPrev = lPrevBoolLinie
                lPrevBoolLinie.OrigNext = pCurrLinie
                pBoolLinie0.OrigPrev = pCurrLinie
            Else
                pCurrLinie = pCurrLinie.OrigNext
                pCurrLinie.Change(pStartX, pStartY, pStartZ, pEndX, pEndY, pEndZ, pEdgeIsRounded)
            End If
            Dim lPrev As AS_BoolLinie
            If pFaceLinie0 Is Nothing Then
                pFaceLinie0 = pCurrLinie
                pFaceLinie0.Prev = pFaceLinie0
                pFaceLinie0.Next = Nothing
            Else
                lPrev = pFaceLinie0.Prev
                pCurrLinie.Next = Nothing
                pCurrLinie.Prev = lPrev
                lPrev.Next = pCurrLinie
                pFaceLinie0.Prev = pCurrLinie
            End If
        End If
    End Sub
    Public Function RemoveLine(ByRef pFaceLinie0 As AS_BoolLinie, ByRef pLinie As AS_BoolLinie) As AS_BoolLinie
        Dim lPrevLine As AS_BoolLinie
        ' Returns the line to examine next, which is how Process continues its scan. Removing the
        ' head copies the second line's data into the head object and unlinks the second object,
        ' so the head keeps its identity and is also the result; removing the tail returns
        ' Nothing; a middle line returns its successor. Pool links through OrigNext are not
        ' touched.
        If pLinie Is Nothing OrElse pFaceLinie0 Is Nothing Then Return Nothing
        If pLinie Is pFaceLinie0 Then
            If pLinie.Next Is Nothing Then
                pFaceLinie0.Next = Nothing
                pFaceLinie0.Prev = Nothing
                pFaceLinie0 = Nothing
                RemoveLine = Nothing
            Else
                pFaceLinie0.Change(pLinie.Next.StartX, pLinie.Next.StartY, pLinie.Next.StartZ, pLinie.Next.EndX, pLinie.Next.EndY, pLinie.Next.EndZ, pLinie.Next.EdgeIsRounded)
                pFaceLinie0.Next = pLinie.Next.Next
                If pFaceLinie0.Next Is Nothing Then
                    pFaceLinie0.Prev = pFaceLinie0
                    RemoveLine = pFaceLinie0
                Else
                    pFaceLinie0.Next.Prev = pFaceLinie0
                    RemoveLine = pLinie.Next
                    RemoveLine = pFaceLinie0
                End If
            End If
        Else
            lPrevLine = pFaceLinie0.Prev
            If pLinie Is lPrevLine Then
                pLinie.Prev.Next = Nothing
                pFaceLinie0.Prev = lPrevLine.Prev
                RemoveLine = Nothing
            Else
                pLinie.Prev.Next = pLinie.Next
                pLinie.Next.Prev = pLinie.Prev
                RemoveLine = pLinie.Next
            End If
        End If
        Return RemoveLine
    End Function
    ''' <summary>
    ''' Entfernt einen Joint aus der Liste der Joints.
    ''' </summary>
    ''' <param name="pBoolJoint0">Anfang der Liste der Joints</param>
    ''' <param name="pJoint">Joint, der aus der Liste entfernt werden soll.</param>
    ''' <returns>Nothing, wenn die Liste leer ist oder der letzte Joint entfernt wurde, sonst der nächste Joint</returns>
    ''' <remarks></remarks>
    Public Function RemoveJoint(ByRef pBoolJoint0 As AS_BoolPolyJoint, ByRef pJoint As AS_BoolPolyJoint) As AS_BoolPolyJoint
        Dim NextJoint As AS_BoolPolyJoint = Nothing
        Dim lPrevJoint As AS_BoolPolyJoint
        ' Same removal rules as RemoveLine, for the joint lists: a removed head takes over the
        ' second joint's X, direction, vertex and pair through Cange, and the result is the joint
        ' to continue with, or Nothing.
        If pJoint Is Nothing OrElse pBoolJoint0 Is Nothing Then Return Nothing
        If pJoint Is pBoolJoint0 Then
            If pJoint.Next Is Nothing Then
                pBoolJoint0.Next = Nothing
                pBoolJoint0.Prev = Nothing
                pBoolJoint0 = Nothing
                NextJoint = Nothing
            Else
                pBoolJoint0.Cange(pJoint.Next.X, pJoint.Next.DirectionIsStartToEnd, pJoint.Next.Vertex, pJoint.Next.PairJoint)
                pBoolJoint0.Next = pJoint.Next.Next
                If pBoolJoint0.Next Is Nothing Then
                    pBoolJoint0.Prev = pBoolJoint0
                    NextJoint = pBoolJoint0
                Else
                    pBoolJoint0.Next.Prev = pBoolJoint0
                    NextJoint = pJoint.Next
                    NextJoint = pBoolJoint0
                End If
            End If
        Else
            lPrevJoint = pBoolJoint0.Prev
            If pJoint Is lPrevJoint Then
                pJoint.Prev.Next = Nothing
                pBoolJoint0.Prev = lPrevJoint.Prev
                NextJoint = Nothing
            Else
                pJoint.Prev.Next = pJoint.Next
                pJoint.Next.Prev = pJoint.Prev
                NextJoint = pJoint.Next
            End If
        End If
        Return NextJoint
    End Function
    Public Function AddVertex(ByRef pBoolVertex0 As AS_BoolVertex2d, ByRef pStartVertex0 As AS_BoolVertex2d, ByVal pStartNewPolygon As Boolean, _
                              ByVal X As Double, ByVal Y As Double, ByVal pAppendToStart As Boolean, ByVal pEdgeIsRounded As Boolean) As AS_BoolVertex2d
        Dim lVertex0 As AS_BoolVertex2d, lVertex1 As AS_BoolVertex2d
        Dim lVertex2 As AS_BoolVertex2d, lVertex3d As AS_BoolVertex2d
        ' Takes a node from the pool headed by pBoolVertex0, chained by OrigNext, and links it
        ' into the ring starting at pStartVertex0. A pool head with Prev Nothing marks a cleared
        ' pool and is reused as a one-vertex ring.
        If pBoolVertex0 Is Nothing Then
            pBoolVertex0 = New AS_BoolVertex2d
            pBoolVertex0.OrigPrev = pBoolVertex0
            pBoolVertex0.OrigNext = Nothing
            pBoolVertex0.OrigIndex = 0
            pBoolVertex0.X = X
            pBoolVertex0.Y = Y
            pBoolVertex0.EdgeIsRounded = pEdgeIsRounded
            pBoolVertex0.Prev = pBoolVertex0
            pBoolVertex0.Next = pBoolVertex0
            pStartVertex0 = pBoolVertex0
            AddVertex = pBoolVertex0
            Exit Function
        ElseIf pBoolVertex0.Prev Is Nothing Then
            pBoolVertex0.X = X
            pBoolVertex0.Y = Y
            pBoolVertex0.EdgeIsRounded = pEdgeIsRounded
            pBoolVertex0.Prev = pBoolVertex0
            pBoolVertex0.Next = pBoolVertex0
            pStartVertex0 = pBoolVertex0
            AddVertex = pBoolVertex0
            Exit Function
        End If
        ' The ring's tail is the pool node taken last, so its OrigNext is the next free node; a
        ' new node is created and chained once the pool is used up.
        lVertex0 = pStartVertex0.Prev
        lVertex1 = Nothing
        If lVertex0.OrigNext Is Nothing Then
            lVertex1 = New AS_BoolVertex2d
            lVertex1.OrigNext = Nothing
            lVertex1.OrigPrev = lVertex0
            lVertex1.OrigIndex = lVertex0.OrigIndex + 1
            pBoolVertex0.OrigPrev = lVertex1
            lVertex0.OrigNext = lVertex1
        Else
            lVertex1 = lVertex0.OrigNext
        End If
        ' pStartNewPolygon makes the node a one-vertex ring of its own and moves the ByRef
        ' pStartVertex0 to it.
        If pStartNewPolygon Then
            pStartVertex0 = lVertex1
            pStartVertex0.Prev = pStartVertex0
            pStartVertex0.Next = pStartVertex0
            pStartVertex0.X = X
            pStartVertex0.Y = Y
            pStartVertex0.EdgeIsRounded = pEdgeIsRounded
        Else
            lVertex2 = pStartVertex0.Prev
            lVertex1.Next = pStartVertex0
            lVertex1.Prev = lVertex2
            lVertex2.Next = lVertex1
            pStartVertex0.Prev = lVertex1
            ' Prepending shifts every value one step towards the tail and then writes the new
            ' point into the start vertex, so the start object and the rule that the tail is the
            ' latest pool node both hold. Example: ring A, B, C plus D gives D, A, B, C; the node
            ' returned is the new tail, which then holds C, not D.
            If pAppendToStart Then
                lVertex3d = lVertex1
                Do
                    lVertex3d.X = lVertex3d.Prev.X
                    lVertex3d.Y = lVertex3d.Prev.Y
                    lVertex3d.EdgeIsRounded = lVertex3d.Prev.EdgeIsRounded
                    lVertex3d = lVertex3d.Prev
                Loop Until lVertex3d Is pStartVertex0
                pStartVertex0.X = X
                pStartVertex0.Y = Y
                pStartVertex0.EdgeIsRounded = pEdgeIsRounded
            Else
                lVertex1.X = X
                lVertex1.Y = Y
                lVertex1.EdgeIsRounded = pEdgeIsRounded
            End If
        End If
        AddVertex = lVertex1
    End Function
    ''' <summary>
    ''' Löscht einen bestimmten Vertex aus der Liste BoolVertex.
    ''' </summary>
    ''' <param name="pStartVertex0">Start-Vertex der Liste.</param>
    ''' <param name="pVertex">Vertex, der gelöscht werden soll. Danach der nächste Vertex oder Nothing.</param>
    ''' <remarks></remarks>
    Public Sub RemoveVertex(ByRef pStartVertex0 As AS_BoolVertex2d, ByRef pVertex As AS_BoolVertex2d)
        Dim lPrevVertex As AS_BoolVertex2d
        If pVertex Is Nothing OrElse pStartVertex0 Is Nothing Then Exit Sub
        If pVertex Is pStartVertex0 Then
            If pVertex.Next Is Nothing Then
                pStartVertex0.Next = Nothing
                pStartVertex0.Prev = Nothing
                pVertex = Nothing
            Else
                pStartVertex0.X = pVertex.Next.X
                pStartVertex0.Y = pVertex.Next.Y
                pStartVertex0.Next = pVertex.Next.Next
                If Not pVertex.Next Is Nothing Then pVertex.Next.Prev = pVertex
            End If
        Else
            ' Removing the vertex that pStartVertex0.Prev names sets its predecessor's Next to
            ' Nothing and makes that predecessor the new Prev of the start, so a ring becomes a
            ' list open at its end and pVertex becomes Nothing. A middle vertex is unlinked and
            ' pVertex moves to its successor.
            lPrevVertex = pStartVertex0.Prev
            If pVertex Is lPrevVertex Then
                pVertex.Prev.Next = Nothing
                pStartVertex0.Prev = lPrevVertex.Prev
                pVertex = Nothing
            Else
                pVertex.Prev.Next = pVertex.Next
                pVertex.Next.Prev = pVertex.Prev
                pVertex = pVertex.Next
            End If
        End If
    End Sub
    Public Sub CleanUeberlappungen(ByRef pBoolStrecke0 As AS_BoolStrecke)
        Dim lSthRemoved As Boolean
        Dim lHoleStreckeRemoved As AS_BoolStrecke, lHoleStrecke As AS_BoolStrecke
        Dim lIdentischToleranz As Double = IdentischToleranz
        lSthRemoved = False
        lHoleStrecke = pBoolStrecke0
        lHoleStreckeRemoved = Nothing
        ' Merges every pair of stretches that overlap or lie within IdentischToleranz of each
        ' other into the earlier one and removes the later. After a merge the inner scan restarts
        ' behind the current stretch and the outer loop stays on it, since the widened stretch may
        ' now reach others. Example: [0,2], [5,6], [1.5,4] becomes [0,4], [5,6].
        Do While Not lHoleStrecke Is Nothing
            lSthRemoved = False
            lHoleStreckeRemoved = lHoleStrecke.Next
            Do While Not lHoleStreckeRemoved Is Nothing
                If lHoleStrecke.StartL < lHoleStreckeRemoved.EndL + lIdentischToleranz AndAlso lHoleStrecke.EndL > lHoleStreckeRemoved.StartL - lIdentischToleranz Then
                    lHoleStrecke.Cange(Math.Min(lHoleStrecke.StartL, lHoleStreckeRemoved.StartL), Math.Max(lHoleStrecke.EndL, lHoleStreckeRemoved.EndL))
                    RemoveStrecke(pBoolStrecke0, lHoleStreckeRemoved)
                    lHoleStreckeRemoved = lHoleStrecke
                    lSthRemoved = True
                End If
                lHoleStreckeRemoved = lHoleStreckeRemoved.Next
            Loop
            If Not lSthRemoved Then
                lHoleStrecke = lHoleStrecke.Next
            End If
        Loop
    End Sub
    Public Sub StreckeAbziehen(ByRef pBoolStrecke0 As AS_BoolStrecke, ByVal pStartLength As Double, ByVal pEndLength As Double)
        Dim lSliceLength As Double
        Dim lBoolStrecke As AS_BoolStrecke
        Dim lSliced As Boolean
        Dim lIdentischToleranz As Double
        lIdentischToleranz = IdentischToleranz
        lSliceLength = 0.0
        lBoolStrecke = pBoolStrecke0
        If pStartLength > pEndLength Then
            Swap(pStartLength, pEndLength)
        End If
        lSliced = False
        Do While Not lBoolStrecke Is Nothing
            lSliced = False
            ' Cuts [pStartLength, pEndLength] out of each stretch overlapping it by more than the
            ' tolerance. Example with the cut [3,4]: [0,10] splits into [0,3] and [4,10], the
            ' right piece added at the list end; [3.5,3.8] is removed; [0,3.5] becomes [0,3];
            ' [3.5,9] becomes [4,9].
            If lBoolStrecke.StartL < pEndLength - lIdentischToleranz AndAlso _
               lBoolStrecke.EndL > pStartLength + lIdentischToleranz Then
                If lBoolStrecke.StartL < pStartLength - lIdentischToleranz AndAlso _
                   lBoolStrecke.EndL > pEndLength + lIdentischToleranz Then
                    lSliceLength = lBoolStrecke.EndL
                    lBoolStrecke.CangeEndL(pStartLength)
                    AddStrecke(pBoolStrecke0, pEndLength, lSliceLength)
                ElseIf lBoolStrecke.StartL > pStartLength - lIdentischToleranz AndAlso _
                       lBoolStrecke.EndL < pEndLength + lIdentischToleranz Then
                    RemoveStrecke(pBoolStrecke0, lBoolStrecke)
                    lSliced = True
                ElseIf lBoolStrecke.StartL < pStartLength - lIdentischToleranz Then
                    lBoolStrecke.CangeEndL(pStartLength)
                ElseIf lBoolStrecke.EndL > pEndLength + lIdentischToleranz Then
                    lBoolStrecke.CangeStartL(pEndLength)
                End If
            End If
            ' After a removal RemoveStrecke has already moved lBoolStrecke to the element to check
            ' next, so the normal step is skipped.
            If Not lSliced Then
                lBoolStrecke = lBoolStrecke.Next
            End If
        Loop
    End Sub
    Public Sub RemoveStrecke(ByRef pBoolStrecke0 As AS_BoolStrecke, ByRef pStrecke As AS_BoolStrecke)
        Dim lLastBoolStrecke As AS_BoolStrecke
        If pStrecke Is Nothing OrElse pBoolStrecke0 Is Nothing Then Exit Sub
        ' Removing the head copies the second stretch into the head and unlinks the second, and
        ' pStrecke becomes the head, now holding that data; removing the tail yields Nothing and a
        ' middle stretch yields its successor. pStrecke is ByRef so the callers' loops carry on
        ' from the right element.
        If pStrecke Is pBoolStrecke0 Then
            If pStrecke.Next Is Nothing Then
                pBoolStrecke0.Next = Nothing
                pBoolStrecke0.Prev = Nothing
                pStrecke = Nothing
            Else
                pBoolStrecke0.Cange(pStrecke.Next.StartL, pStrecke.Next.EndL)
                pBoolStrecke0.Next = pStrecke.Next.Next
                If pBoolStrecke0.Next Is Nothing Then
                    pBoolStrecke0.Prev = pBoolStrecke0
                Else
                    pBoolStrecke0.Next.Prev = pBoolStrecke0
                End If
                pStrecke = pBoolStrecke0
            End If
        Else
            lLastBoolStrecke = pBoolStrecke0.Prev
            If pStrecke Is lLastBoolStrecke Then
                pStrecke.Prev.Next = Nothing
                pBoolStrecke0.Prev = lLastBoolStrecke.Prev
                pStrecke = Nothing
            Else
                pStrecke.Prev.Next = pStrecke.Next
                pStrecke.Next.Prev = pStrecke.Prev
                pStrecke = pStrecke.Next
            End If
        End If
    End Sub
    Public Sub RemoveFace(ByRef pFace0 As AS_Face_vi, ByRef pFace As AS_Face_vi)
        Dim lLastFace As AS_Face_vi
        ' Unlinks pFace from a selection list and then points pFace at the head, so a caller
        ' walking the list restarts from the front. A removed head hands its tail pointer to its
        ' successor, which becomes the new head.
        If pFace Is Nothing OrElse pFace0 Is Nothing Then Exit Sub
        If pFace Is pFace0 Then
            If pFace.NextInSelFaceList Is Nothing Then
                pFace0.PrevInSelFaceList = Nothing
                pFace0 = Nothing
            Else
                pFace.NextInSelFaceList.PrevInSelFaceList = pFace0.PrevInSelFaceList
                pFace0 = pFace.NextInSelFaceList
            End If
        Else
            lLastFace = pFace0.PrevInSelFaceList
            If pFace Is lLastFace Then
                lLastFace.PrevInSelFaceList.NextInSelFaceList = Nothing
                pFace0.PrevInSelFaceList = lLastFace.PrevInSelFaceList
            Else
                pFace.PrevInSelFaceList.NextInSelFaceList = pFace.NextInSelFaceList
                If pFace.NextInSelFaceList Is Nothing Then Exit Sub
                pFace.NextInSelFaceList.PrevInSelFaceList = pFace.PrevInSelFaceList
            End If
        End If
        pFace = pFace0
    End Sub
    Public Sub AddStrecke(ByRef pBoolStrecke0 As AS_BoolStrecke, ByVal pStartLength As Double, ByVal pEndLength As Double)
        Dim lNextBoolStrecke As AS_BoolStrecke
        Dim lBoolStrecke As AS_BoolStrecke
        Dim lHoleStrecke As AS_BoolStrecke
        ' Same pooling as AddVertex through OrigNext, with a head whose Prev is Nothing marking a
        ' cleared list. The ends are put in order only when the list already holds stretches.
        If pBoolStrecke0 Is Nothing Then
            pBoolStrecke0 = New AS_BoolStrecke(pStartLength, pEndLength)
            pBoolStrecke0.OrigPrev = pBoolStrecke0
            pBoolStrecke0.OrigNext = Nothing
            pBoolStrecke0.Prev = pBoolStrecke0
            pBoolStrecke0.Next = Nothing
        ElseIf pBoolStrecke0.Prev Is Nothing Then
            pBoolStrecke0.Cange(pStartLength, pEndLength)
            pBoolStrecke0.Geloescht = False
            pBoolStrecke0.Prev = pBoolStrecke0
            pBoolStrecke0.Next = Nothing
        Else
            If pStartLength > pEndLength Then
                Swap(pStartLength, pEndLength)
            End If
            ' A new stretch that StreckenUeberlappung finds overlapping an existing one, widened
            ' by IdentischToleranz on each side, extends the first such stretch instead of taking
            ' a node. Example: with [0,2] present, adding [2,3] gives [0,3].
            Dim lFoundOverleap As Boolean = False, lOverleap As Double = 0.0
            lBoolStrecke = pBoolStrecke0
            Dim lIdentischToleranz As Double = IdentischToleranz
            Do While Not lBoolStrecke Is Nothing
                lOverleap = StreckenUeberlappung(lBoolStrecke.StartL - IdentischToleranz, lBoolStrecke.EndL + IdentischToleranz, pStartLength, pEndLength)
                If lOverleap > 0.0 Then
                    lBoolStrecke.Cange(Math.Min(lBoolStrecke.StartL, pStartLength), Math.Max(lBoolStrecke.EndL, pEndLength))
                    lFoundOverleap = True
                    Exit Do
                Else
                    lBoolStrecke = lBoolStrecke.Next
                End If
            Loop
            If Not lFoundOverleap Then
                lNextBoolStrecke = pBoolStrecke0.Prev
                lHoleStrecke = Nothing
                If lNextBoolStrecke.OrigNext Is Nothing Then
                    lHoleStrecke = New AS_BoolStrecke
                    lHoleStrecke.OrigNext = Nothing
                    lHoleStrecke.OrigPrev = lNextBoolStrecke
                    pBoolStrecke0.OrigPrev = lHoleStrecke
                    lNextBoolStrecke.OrigNext = lHoleStrecke
                Else
                    lHoleStrecke = lNextBoolStrecke.OrigNext
                End If
                lHoleStrecke.Next = Nothing
                lHoleStrecke.Prev = lNextBoolStrecke
                lHoleStrecke.Cange(pStartLength, pEndLength)
                lHoleStrecke.Geloescht = False
                lNextBoolStrecke.Next = lHoleStrecke
                pBoolStrecke0.Prev = lHoleStrecke
            End If
        End If
    End Sub
    Public Sub AddX(ByRef pBoolX0 As AS_BoolX, ByVal pX As Double)
        Dim lNewBoolX As AS_BoolX
        Dim lBackupX As Double
        Dim lLastBoolX As AS_BoolX
        Dim lBoolY As AS_BoolX
        If pBoolX0 Is Nothing Then
            pBoolX0 = New AS_BoolX(pX)
            pBoolX0.OrigPrev = pBoolX0
            pBoolX0.OrigNext = Nothing
            pBoolX0.Prev = pBoolX0
            pBoolX0.Next = Nothing
        ElseIf pBoolX0.Prev Is Nothing Then
            pBoolX0.X = pX
            pBoolX0.Prev = pBoolX0
            pBoolX0.Next = Nothing
        Else
            ' Keeps the list ascending: the value goes to a new tail, trading places with the old
            ' tail if smaller, then moves towards the head by value swaps until it is not below
            ' its predecessor. Example: 1, 4, 6 plus 3 gives 1, 4, 3, 6 and then 1, 3, 4, 6.
            lLastBoolX = pBoolX0.Prev
            lNewBoolX = Nothing
            If lLastBoolX.OrigNext Is Nothing Then
                If pX < lLastBoolX.X Then
                    lNewBoolX = New AS_BoolX(lLastBoolX.X)
                    lLastBoolX.X = pX
                Else
                    lNewBoolX = New AS_BoolX(pX)
                End If
                lNewBoolX.OrigNext = Nothing
                lNewBoolX.OrigPrev = lLastBoolX
                pBoolX0.OrigPrev = lNewBoolX
                lLastBoolX.OrigNext = lNewBoolX
            Else
                lNewBoolX = lLastBoolX.OrigNext
                If pX < lLastBoolX.X Then
                    lNewBoolX.X = lLastBoolX.X
                    lLastBoolX.X = pX
                Else
                    lNewBoolX.X = pX
                End If
            End If
            lNewBoolX.Next = Nothing
            lNewBoolX.Prev = lLastBoolX
            lLastBoolX.Next = lNewBoolX
            pBoolX0.Prev = lNewBoolX

            lBoolY = lNewBoolX.Prev
            lBackupX = 0.0
            Do Until lBoolY Is pBoolX0
                If lBoolY.X < lBoolY.Prev.X Then
                    lBackupX = lBoolY.X
                    lBoolY.X = lBoolY.Prev.X
                    lBoolY.Prev.X = lBackupX
                Else
                    Exit Do
                End If
                lBoolY = lBoolY.Prev
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Löscht die Liste der Vertizes.
    ''' </summary>
    ''' <param name="pBoolVertex0">Erstes Element der Liste</param>
    ''' <remarks></remarks>
    Public Sub ClearVertices(pBoolVertex0 As AS_BoolVertex2d)
        ' Cuts the head's links and leaves every node in the OrigNext pool; a head with Prev
        ' Nothing is what AddVertex, AddStrecke, AddX and AddJoint treat as an emptied list to
        ' reuse. ClearStrecken, ClearXes and ClearJoints work the same way.
        If pBoolVertex0 Is Nothing Then Exit Sub
        pBoolVertex0.Next = Nothing
        pBoolVertex0.Prev = Nothing
    End Sub
    ''' <summary>
    ''' Löscht die Liste der Strecken.
    ''' </summary>
    ''' <param name="pBoolStrecke0">Startstrecke der Strecken.</param>
    ''' <remarks></remarks>
    Public Sub ClearStrecken(pBoolStrecke0 As AS_BoolStrecke)
        If pBoolStrecke0 Is Nothing Then Exit Sub
        pBoolStrecke0.Next = Nothing
        pBoolStrecke0.Prev = Nothing
    End Sub
    Public Sub ClearXes(pBoolX0 As AS_BoolX)
        If pBoolX0 Is Nothing Then Exit Sub
        pBoolX0.Next = Nothing
        pBoolX0.Prev = Nothing
    End Sub
    ''' <summary>
    ''' Setzt die Schnittlinien der Face zu Polygonen zusammen und schneidet die Face mit ihnen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Process(ByRef pBoolVertex0 As AS_BoolVertex2d, pIsSubject As Boolean, pClipTyp As AS_ClipType, ByRef pSubjects As List(Of List(Of TDoublePoint)), ByRef pClips As List(Of List(Of TDoublePoint)), ByRef pSolution As List(Of List(Of TDoublePoint)), ByRef pClipper As TClipper, pIntersectionBox As AS_BoundingBox, ByRef pBooloMinJoint0 As AS_BoolPolyJoint, ByRef pBooloMaxJoint0 As AS_BoolPolyJoint, pRunsCount As Integer, ByRef pSamePlaneFaces0 As AS_Face_vi, pSlopePrecision As Double)
        Dim lStartX As Double = 0.0, lStartY As Double = 0.0, lStartZ As Double = 0.0
        Dim lNvlMinX_Z As Double, lNvlMinY_Z As Double, lNvlMaxZ_Z As Double
        Dim lNvlClockX As Double, lNvlClockY As Double, lNvlClockZ As Double
        Dim lEdgeIsRounded As Boolean
        Dim lChainEndX As Double, lChainEndY As Double
        Dim lEndVertexX As Double, lEndVertexY As Double
        Dim lStartVertexX As Double, lStartVertexY As Double
        Dim lPolygonEndVertexCount As Integer, lPolygonCount As Integer
        Dim lNewBoolVertex As AS_BoolVertex2d
        Dim lChainStartX As Double, lChainStartY As Double
        Dim lPointX As Double, lPointY As Double, lPointZ As Double
        Dim lCurrBoolPolygon As BoolPolygon, lPolygon0 As BoolPolygon
        Dim lEdgeMaxLength As Double
        Dim lBoolLinie As AS_BoolLinie
        Dim lLinieIsFound As Boolean
        Dim lLastNotFoundCount As Integer, lNotFoundCount As Integer
        Dim lNewPolygon As BoolPolygon
        Dim lBoolVertex As AS_BoolVertex2d
        Dim lFaceVertex As Vertex
        Dim lScreenX As Double, lScreenY As Double
        Dim lSubject As TPolygon
        Dim lClip As TPolygon
        Dim lReversePolgons As Boolean
        ' The first vertex is the 2D origin for the cut lines, the face polygons and the result,
        ' so a face whose first polygon has fewer than three vertices is left alone.
        If Not GetStartPoint(lStartX, lStartY, lStartZ) Then
            Exit Sub
        End If
        lNvlMinX_Z = 0.0 : lNvlMinY_Z = 0.0 : lNvlMaxZ_Z = 0.0
        lNvlClockX = 0.0 : lNvlClockY = 0.0 : lNvlClockZ = 0.0

        If _Typ = Typ.Clip And _OrigIndex = 3 Then
            _CurrPolygon = _Polygon0
        End If
        ' Same reference axis and in-plane axes as Transform, so 2D points here map back to 3D as
        ' start + x·axis1 + y·axis2. If either GetNormalVektor call returns non-zero, nothing
        ' happens at all.
        If Math.Abs(_Normal.X) < Cos(45) Then
            lNvlMinX_Z = 1 : lNvlMinY_Z = 0 : lNvlMaxZ_Z = 0
        Else
            lNvlMinX_Z = 0 : lNvlMinY_Z = 0 : lNvlMaxZ_Z = 1
        End If
        If GetNormalVektor(-_Normal.X, -_Normal.Y, -_Normal.Z, 0, 0, 0, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lNvlClockX, lNvlClockY, lNvlClockZ, IdentischToleranz) = 0 AndAlso _
           GetNormalVektor(_Normal.X, _Normal.Y, _Normal.Z, 0, 0, 0, lNvlClockX, lNvlClockY, lNvlClockZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, IdentischToleranz) = 0 Then
            lStartVertexX = 0.0 : lStartVertexY = 0.0
            lEndVertexX = 0.0 : lEndVertexY = 0.0
            lPolygon0 = New BoolPolygon
            lPolygonEndVertexCount = 0
            lPolygonCount = 0
            lCurrBoolPolygon = Nothing
            lNewBoolVertex = Nothing
            lChainStartX = 0.0 : lChainStartY = 0.0
            lChainEndX = 0.0 : lChainEndY = 0.0
            ' Line ends closer than IdentischToleranz times 7 count as the same point while lines
            ' are chained.
            lEdgeMaxLength = 7.0
            lEdgeIsRounded = False
            ClearVertices(pBoolVertex0)
            ' The first cut line seeds the first chain with its two ends; the chain's start and
            ' end are tracked apart so lines can be attached at either side.
            If Not _FaceLinie0 Is Nothing Then
                lBoolLinie = _FaceLinie0
                lEdgeIsRounded = lBoolLinie.EdgeIsRounded
                lStartVertexX = TransformBy(lStartX, lStartY, lStartZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lBoolLinie.StartX, lBoolLinie.StartY, lBoolLinie.StartZ)
                lStartVertexY = TransformBy(lStartX, lStartY, lStartZ, lNvlClockX, lNvlClockY, lNvlClockZ, lBoolLinie.StartX, lBoolLinie.StartY, lBoolLinie.StartZ)
                lEndVertexX = TransformBy(lStartX, lStartY, lStartZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lBoolLinie.EndX, lBoolLinie.EndY, lBoolLinie.EndZ)
                lEndVertexY = TransformBy(lStartX, lStartY, lStartZ, lNvlClockX, lNvlClockY, lNvlClockZ, lBoolLinie.EndX, lBoolLinie.EndY, lBoolLinie.EndZ)
                lNewBoolVertex = AddVertex(pBoolVertex0, lNewBoolVertex, False, lStartVertexX, lStartVertexY, False, lEdgeIsRounded)
                lPolygon0.Vertex0 = lNewBoolVertex
                lCurrBoolPolygon = lPolygon0
                lPolygonCount += 1
                lCurrBoolPolygon.IsClosed = False
                AddVertex(pBoolVertex0, lNewBoolVertex, False, lEndVertexX, lEndVertexY, False, lEdgeIsRounded)
                lPolygonEndVertexCount = 2
                lChainStartX = lStartVertexX
                lChainStartY = lStartVertexY
                lChainEndX = lEndVertexX
                lChainEndY = lEndVertexY
                lBoolLinie = RemoveLine(_FaceLinie0, lBoolLinie)
                'Die übrigen Linien werden an den Anfang oder das Ende der Kette angehängt.
                lNotFoundCount = 0
                lLastNotFoundCount = -1
                lLinieIsFound = False
                ' Each pass tries every remaining line at both chain ends: a line whose start or
                ' end meets the chain start is prepended by its other end, one meeting the chain
                ' end is appended. Example: chain (0,0) to (1,0); line (1,0)–(1,1) appends (1,1);
                ' line (0,1)–(0,0) prepends (0,1). Passes are capped at 10000.
                For lCounter As Integer = 1 To 10000
                    lNotFoundCount = 0
                    Do While Not lBoolLinie Is Nothing
                        lEdgeIsRounded = lBoolLinie.EdgeIsRounded
                        lStartVertexX = TransformBy(lStartX, lStartY, lStartZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lBoolLinie.StartX, lBoolLinie.StartY, lBoolLinie.StartZ)
                        lStartVertexY = TransformBy(lStartX, lStartY, lStartZ, lNvlClockX, lNvlClockY, lNvlClockZ, lBoolLinie.StartX, lBoolLinie.StartY, lBoolLinie.StartZ)
                        lEndVertexX = TransformBy(lStartX, lStartY, lStartZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lBoolLinie.EndX, lBoolLinie.EndY, lBoolLinie.EndZ)
                        lEndVertexY = TransformBy(lStartX, lStartY, lStartZ, lNvlClockX, lNvlClockY, lNvlClockZ, lBoolLinie.EndX, lBoolLinie.EndY, lBoolLinie.EndZ)
                        lLinieIsFound = False
                        If Distance(lChainStartX, lChainStartY, lStartVertexX, lStartVertexY) < IdentischToleranz * lEdgeMaxLength Then
                            AddVertex(pBoolVertex0, lNewBoolVertex, False, lEndVertexX, lEndVertexY, True, lEdgeIsRounded)
                            lLinieIsFound = True
                            lChainStartX = lEndVertexX
                            lChainStartY = lEndVertexY
                        ElseIf Distance(lChainStartX, lChainStartY, lEndVertexX, lEndVertexY) < IdentischToleranz * lEdgeMaxLength Then
                            AddVertex(pBoolVertex0, lNewBoolVertex, False, lStartVertexX, lStartVertexY, True, lEdgeIsRounded)
                            lLinieIsFound = True
                            lChainStartX = lStartVertexX
                            lChainStartY = lStartVertexY
                        ElseIf Distance(lChainEndX, lChainEndY, lStartVertexX, lStartVertexY) < IdentischToleranz * lEdgeMaxLength Then
                            AddVertex(pBoolVertex0, lNewBoolVertex, False, lEndVertexX, lEndVertexY, False, lEdgeIsRounded)
                            lLinieIsFound = True
                            lChainEndX = lEndVertexX
                            lChainEndY = lEndVertexY
                        ElseIf Distance(lChainEndX, lChainEndY, lEndVertexX, lEndVertexY) < IdentischToleranz * lEdgeMaxLength Then
                            AddVertex(pBoolVertex0, lNewBoolVertex, False, lStartVertexX, lStartVertexY, False, lEdgeIsRounded)
                            lLinieIsFound = True
                            lChainEndX = lStartVertexX
                            lChainEndY = lStartVertexY
                        End If
                        If lLinieIsFound Then
                            lBoolLinie = RemoveLine(_FaceLinie0, lBoolLinie)
                            lPolygonEndVertexCount += 1
                        Else
                            lNotFoundCount += 1
                            lBoolLinie = lBoolLinie.Next
                        End If
                    Loop
                    ' Every line was attached, so the current chain is complete.
                    If lNotFoundCount = 0 Then
                        lCurrBoolPolygon.Count = lPolygonEndVertexCount
                        Exit For
                    End If
                    ' A pass leaving as many lines unmatched as the one before made no progress,
                    ' so the current chain is finished and a new one starts from the first
                    ' remaining line; lLastNotFoundCount starts at −1, so the first pass never
                    ' lands here.
                    If lLastNotFoundCount = lNotFoundCount Then
                        'Keine Linie passt mehr an die Kette: ein neues Polygon beginnen.
                        lCurrBoolPolygon.Count = lPolygonEndVertexCount
                        lNewPolygon = New BoolPolygon
                        lPolygonCount += 1
                        lCurrBoolPolygon.Next = lNewPolygon
                        lCurrBoolPolygon = lNewPolygon
                        lCurrBoolPolygon.IsClosed = False
                        lBoolLinie = _FaceLinie0
                        If lBoolLinie Is Nothing Then
                            Exit For
                        End If
                        lEdgeIsRounded = lBoolLinie.EdgeIsRounded
                        lStartVertexX = TransformBy(lStartX, lStartY, lStartZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lBoolLinie.StartX, lBoolLinie.StartY, lBoolLinie.StartZ)
                        lStartVertexY = TransformBy(lStartX, lStartY, lStartZ, lNvlClockX, lNvlClockY, lNvlClockZ, lBoolLinie.StartX, lBoolLinie.StartY, lBoolLinie.StartZ)
                        lEndVertexX = TransformBy(lStartX, lStartY, lStartZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lBoolLinie.EndX, lBoolLinie.EndY, lBoolLinie.EndZ)
                        lEndVertexY = TransformBy(lStartX, lStartY, lStartZ, lNvlClockX, lNvlClockY, lNvlClockZ, lBoolLinie.EndX, lBoolLinie.EndY, lBoolLinie.EndZ)
                        lNewBoolVertex = AddVertex(pBoolVertex0, lNewBoolVertex, True, lStartVertexX, lStartVertexY, False, lEdgeIsRounded)
                        lCurrBoolPolygon.Vertex0 = lNewBoolVertex
                        AddVertex(pBoolVertex0, lNewBoolVertex, False, lEndVertexX, lEndVertexY, False, lEdgeIsRounded)
                        lPolygonEndVertexCount = 2
                        lChainStartX = lStartVertexX
                        lChainStartY = lStartVertexY
                        lChainEndX = lEndVertexX
                        lChainEndY = lEndVertexY
                        lBoolLinie = RemoveLine(_FaceLinie0, lBoolLinie)
                    Else
                        lLastNotFoundCount = lNotFoundCount
                    End If
                    lBoolLinie = _FaceLinie0
                Next
            End If

            If lPolygonCount > 0 Then
                'Jedes Polygon muss eine geschlossene Figur sein.
                If Not AllPolygonsAreClosed(lPolygon0) Then
                    ' If JoinPolygonEnds cannot close the chains, lPolygonCount drops to 0, and
                    ' neither the clipping below nor the no-line branch runs, so the face and
                    ' _Contributes stay as they were.
                    If Not JoinPolygonEnds(lPolygon0, pIntersectionBox, lStartX, lStartY, lStartZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lNvlClockX, lNvlClockY, lNvlClockZ, pBooloMinJoint0, pBooloMaxJoint0, pBoolVertex0, lNewBoolVertex, pRunsCount) Then
                        lPolygonCount = 0
                    End If
                End If
                If lPolygonCount > 0 Then
                    ' The ByRef clipper buffers are emptied first so nothing from an earlier call
                    ' remains.
                    pSubjects.Clear()
                    pClips.Clear()
                    pSolution.Clear()
                    pClipper.Clear()
                    lFaceVertex = Nothing
                    lScreenX = 0.0 : lScreenY = 0.0
                    _CurrPolygon = _Polygon0
                    ' Subjects: every counted polygon of this face, outlines and holes alike, in
                    ' the 2D frame and with their rounded flags.
                    For lPolygonCounter As Integer = 0 To _Count - 1
                        lSubject = New TPolygon
                        lSubject.Capacity = _CurrPolygon.Count
                        lFaceVertex = _CurrPolygon.Vertex0
                        For lVertexCounter As Integer = 0 To _CurrPolygon.Count - 1
                            lScreenX = TransformBy(lStartX, lStartY, lStartZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lFaceVertex.X, lFaceVertex.Y, lFaceVertex.Z)
                            lScreenY = TransformBy(lStartX, lStartY, lStartZ, lNvlClockX, lNvlClockY, lNvlClockZ, lFaceVertex.X, lFaceVertex.Y, lFaceVertex.Z)
                            lSubject.Add(New TDoublePoint(lScreenX, lScreenY, lFaceVertex.EdgeIsRounded))
                            lFaceVertex = lFaceVertex.Next
                        Next
                        pSubjects.Add(lSubject)
                        _CurrPolygon = _CurrPolygon.Next
                    Next
                    lBoolVertex = Nothing
                    lCurrBoolPolygon = lPolygon0
                    ' Clips: only closed chains with more than two vertices; open chains are left
                    ' out.
                    Do While Not lCurrBoolPolygon Is Nothing
                        If lCurrBoolPolygon.IsClosed Then
                            lClip = New TPolygon
                            lClip.Capacity = lCurrBoolPolygon.Count
                            lBoolVertex = lCurrBoolPolygon.Vertex0
                            For lVertexCounter As Integer = 0 To lCurrBoolPolygon.Count - 1
                                lClip.Add(New TDoublePoint(lBoolVertex.X, lBoolVertex.Y, lBoolVertex.EdgeIsRounded))
                                lBoolVertex = lBoolVertex.Next
                            Next
                            If lClip.Count > 2 Then
                                pClips.Add(lClip)
                            End If
                        End If
                        lCurrBoolPolygon = lCurrBoolPolygon.Next
                    Loop
                    If pClipper.AddPolyPolygon(pSubjects, TPolyType.ptSubject, pSlopePrecision) AndAlso _
                       pClipper.AddPolyPolygon(pClips, TPolyType.ptClip, pSlopePrecision) Then
                        ' lReversePolgons is set only for the listed combinations of pRunsCount,
                        ' _Typ, _OrigIndex and normal X, and is handed to Execute.
                        lReversePolgons = False
                        If pRunsCount = 1 AndAlso _Typ = Typ.Subject Then
                            If _OrigIndex = 23 Then
                                lReversePolgons = True
                            End If
                        End If
                        If pRunsCount = 6 AndAlso _Typ = Typ.Clip AndAlso _Normal.X > 0.9 Then
                            lReversePolgons = True
                        End If

                        ' For a difference a clip face keeps what the chains enclose and a subject
                        ' face what they do not; a union runs a difference. An intersection has no
                        ' case here, so pSolution stays empty and the face is emptied below while
                        ' still marked as contributing.
                        Select Case pClipTyp
                            Case AS_ClipType.ctDifference
                                If _Typ = Typ.Clip Then
                                    pClipper.Execute(TClipType.ctIntersection, pSolution, lReversePolgons)
                                Else
                                    pClipper.Execute(TClipType.ctDifference, pSolution, lReversePolgons)
                                End If
                            Case AS_ClipType.ctUnion
                                pClipper.Execute(TClipType.ctDifference, pSolution, lReversePolgons)
                        End Select
                        ' The face's own polygons are replaced by the solution; an empty solution
                        ' leaves no polygon and _Count 0.
                        Clear()
                        If pSolution.Count > 0 Then
                            If _Typ = Typ.Clip AndAlso HasSamePlaneFaces() Then
                                AddToSelectedFaceList(pSamePlaneFaces0, Me)
                            End If
                            'Zuerst die Außenlinien, danach die Löcher eintragen.
                            For Each lPolygon As TPolygon In pSolution
                                ' Each 2D point maps back as start + x·axis1 + y·axis2 with zero
                                ' original coordinates; the first AddPoylgon after Clear becomes
                                ' the new head.
                                If Not lPolygon.IsHole Then
                                    AddPoylgon(lPolygon.IsHole)
                                    For Each lVertex2d As TDoublePoint In lPolygon
                                        lPointX = lStartX + lVertex2d.X * lNvlMinX_Z + lVertex2d.Y * lNvlClockX
                                        lPointY = lStartY + lVertex2d.X * lNvlMinY_Z + lVertex2d.Y * lNvlClockY
                                        lPointZ = lStartZ + lVertex2d.X * lNvlMaxZ_Z + lVertex2d.Y * lNvlClockZ
                                        Add(0.0, 0.0, 0.0, lPointX, lPointY, lPointZ, lVertex2d.IsRounded)
                                    Next
                                End If
                            Next
                            For Each lPolygon As TPolygon In pSolution
                                If lPolygon.IsHole Then
                                    AddPoylgon(lPolygon.IsHole)
                                    For Each lVertex2d As TDoublePoint In lPolygon
                                        lPointX = lStartX + lVertex2d.X * lNvlMinX_Z + lVertex2d.Y * lNvlClockX
                                        lPointY = lStartY + lVertex2d.X * lNvlMinY_Z + lVertex2d.Y * lNvlClockY
                                        lPointZ = lStartZ + lVertex2d.X * lNvlMaxZ_Z + lVertex2d.Y * lNvlClockZ
                                        Add(0.0, 0.0, 0.0, lPointX, lPointY, lPointZ, lVertex2d.IsRounded)
                                    Next
                                End If
                            Next
                        End If
                        _Contributes = True
                    End If
                End If
            Else
                ' No cut line reached this face: for a difference only subjects contribute
                ' unchanged; for a union every face contributes, and a clip face with coplanar
                ' partners joins pSamePlaneFaces0.
                Select Case pClipTyp
                    Case AS_ClipType.ctDifference
                        If _Typ = Typ.Subject Then
                            _Contributes = True
                        End If
                    Case AS_ClipType.ctUnion
                        _Contributes = True
                        If _Typ = Typ.Clip AndAlso HasSamePlaneFaces() Then
                            AddToSelectedFaceList(pSamePlaneFaces0, Me)
                        End If
                End Select
            End If
        End If
    End Sub
    Private Function HasSamePlaneFaces() As Boolean
        ' Non-empty means a head exists, was not cleared (its Prev is set) and names a face.
        If Not _SamePlaneFace0 Is Nothing AndAlso Not _SamePlaneFace0.Prev Is Nothing AndAlso Not _SamePlaneFace0.Face Is Nothing Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Prüft, ob alle Polygone geschlossen sind. Fallen Anfangs- und Endpunkt eines Polygons zusammen, 
    ''' wird der doppelte Endpunkt entfernt und das Polygon als geschlossen markiert.
    ''' </summary>
    ''' <returns>True, wenn alle Polygone geschlossen sind, False, wenn mindestens ein Polygon offen ist.</returns>
    ''' <remarks></remarks>
    Private Function AllPolygonsAreClosed(thatPolygon0 As AS_Face_vi.BoolPolygon) As Boolean
        Dim lReturnValue As Boolean = True
        Dim lThatPolygon As AS_Face_vi.BoolPolygon = Nothing
        Dim lThatVertex2d As AS_BoolVertex2d = Nothing, lThisVertex2d3d As AS_BoolVertex2d = Nothing
        Dim lPunktIsToSmallForTolerancy As Double = 9
        lThatPolygon = thatPolygon0
        ' A chain whose first and last vertex lie within IdentischToleranz times 9 loses its
        ' duplicate last vertex, is marked closed and its Count drops by one; any other chain
        ' makes the result False, but the loop still finishes so every closable chain is closed.
        ' Example: (0,0), (1,0), (1,1), (0,0) becomes a closed triangle of three vertices.
        Do While Not lThatPolygon Is Nothing
            If Not lThatPolygon.Vertex0 Is Nothing Then
                lThatVertex2d = lThatPolygon.Vertex0
                If Not lThatVertex2d.Prev Is Nothing Then
                    lThisVertex2d3d = lThatVertex2d.Prev
                    If Distance(lThatVertex2d.X, lThatVertex2d.Y, lThisVertex2d3d.X, lThisVertex2d3d.Y) < IdentischToleranz * lPunktIsToSmallForTolerancy Then
                        RemoveVertex(lThatPolygon.Vertex0, lThisVertex2d3d)
                        lThatPolygon.IsClosed = True
                        lThatPolygon.Count -= 1
                    Else
                        lReturnValue = False
                    End If
                End If
            End If
            lThatPolygon = lThatPolygon.Next
        Loop
        Return lReturnValue
    End Function
    ''' <summary>
    ''' Schließt die offenen Polygone, indem ihre Enden an den Grenzen der Intersection-Box gekürzt und 
    ''' über Joints miteinander verbunden werden.
    ''' </summary>
    ''' <param name="pIntersectionBox">Die Intersection-Box.</param>
    ''' <param name="faceStartX">X-Koordinate des Startpunkts der Face.</param>
    ''' <param name="faceStartY">Y-Koordinate des Startpunkts der Face.</param>
    ''' <param name="faceStartZ">Z-Koordinate des Startpunkts der Face.</param>
    ''' <returns>True, wenn Polygone geschlossen werden konnten oder keine Joints nötig waren.</returns>
    ''' <remarks></remarks>
    Private Function JoinPolygonEnds(thatPolygon0 As AS_Face_vi.BoolPolygon, pIntersectionBox As AS_BoundingBox, faceStartX As Double, faceStartY As Double, faceStartZ As Double, pVektorLaengsX As Double, pVektorLaengsY As Double, pVektorLaengsZ As Double, pVektorQuerX As Double, pVektorQuerY As Double, pVektorQuerZ As Double, _
            ByRef pBoolMinJoint0 As AS_BoolPolyJoint, ByRef pBoolMaxJoint0 As AS_BoolPolyJoint, ByRef pBoolVertex0 As AS_BoolVertex2d, pStartVertex As AS_BoolVertex2d, pRunsCount As Integer) As Boolean
        Dim lReturnValue As Boolean = False
        Dim lThisBeamAxeX As Double = 1.0, lThisBeamAxeY As Double = 0.0, lThisBeamAxeZ As Double = 0.0
        Dim lHorizontalAngle As Double = Distance3d(_Normal.X, _Normal.Y, _Normal.Z, lThisBeamAxeX, lThisBeamAxeY, lThisBeamAxeZ)
        Dim lReverseAngle As Double = Distance3d(_Normal.X, _Normal.Y, _Normal.Z, -lThisBeamAxeX, -lThisBeamAxeY, -lThisBeamAxeZ)

        ' A normal within ParallelToleranz of the +X or −X axis returns False, and Process then
        ' leaves the face untouched.
        If lHorizontalAngle < ParallelToleranz OrElse lReverseAngle < ParallelToleranz Then
            Return lReturnValue
        End If
        Dim lNvlX As Double = 0.0, lNvlY As Double = 0.0, lNvlZ As Double = 0.0
        Dim lDirX As Double = 0.0, lDirY As Double = 0.0, lDirZ As Double = 0.0
        ' lNvl is derived from the normal and the X axis and lDir from lNvl and the X axis; both
        ' are reversed when lDir has a positive X part. If either call returns non-zero the result
        ' stays False.
        If GetNormalVektor(_Normal.X, _Normal.Y, _Normal.Z, 0.0, 0.0, 0.0, lThisBeamAxeX, lThisBeamAxeY, lThisBeamAxeZ, lNvlX, lNvlY, lNvlZ, IdentischToleranz) = 0 AndAlso _
           GetNormalVektor(lNvlX, lNvlY, lNvlZ, 0.0, 0.0, 0.0, lThisBeamAxeX, lThisBeamAxeY, lThisBeamAxeZ, lDirX, lDirY, lDirZ, IdentischToleranz) = 0 Then
            If lDirX * lThisBeamAxeX + lDirY * lThisBeamAxeY + lDirZ * lThisBeamAxeZ > 0.0 Then
                lNvlX = -lNvlX
                lNvlY = -lNvlY
                lNvlZ = -lNvlZ
                lDirX = -lDirX
                lDirY = -lDirY
                lDirZ = -lDirZ
            End If
            ' Beams start at the middle of pIntersectionBox's MinX side and, in the second pass,
            ' of its MaxX side, and run along lDir.
            Dim lBoxX As Double = pIntersectionBox.MinX
            Dim lBoxY As Double = (pIntersectionBox.MinY + pIntersectionBox.MaxY) / 2.0
            Dim lBoxZ As Double = (pIntersectionBox.MinZ + pIntersectionBox.MaxZ) / 2.0
            Dim lBeamStartX As Double = lBoxX
            Dim lBeamStartY As Double = lBoxY
            Dim lBeamStartZ As Double = lBoxZ
            Dim lBeamEndX As Double = lBeamStartX + lDirX
            Dim lBeamEndY As Double = lBeamStartY + lDirY
            Dim lBeamEndZ As Double = lBeamStartZ + lDirZ
            Dim lDidTheWork As Boolean = True
            Dim lLaengs As Double = 0.0, lQuer As Double = 0.0
            Dim lStartLaengs As Double = 0.0, lStartQuer As Double = 0.0
            Dim lEndLaengs As Double = 0.0, lEndQuer As Double = 0.0
            Dim lProjection1 As Double, lProjection2 As Double
            Dim lTouchX As Double, lTouchY As Double, lTouchZ As Double
            'Schnittpunkte der Ebene mit den Strahlen an der Min- und der Max-Seite der Intersection-Box.
            For lCounter As Integer = 1 To 2
                ' Each beam is intersected with the face plane as in Intersect, and the hit is
                ' turned into the face's 2D frame: the MinX hit into (lStartLaengs, lStartQuer),
                ' the MaxX hit into (lEndLaengs, lEndQuer). A beam parallel to the plane clears
                ' lDidTheWork and the result stays False.
                If lCounter = 2 Then
                    lBoxX = pIntersectionBox.MaxX
                    lBeamStartX = lBoxX
                    lBeamEndX = lBeamStartX + lDirX
                End If
                lProjection1 = TransformBy(faceStartX, faceStartY, faceStartZ, _Normal.X, _Normal.Y, _Normal.Z, lBeamStartX, lBeamStartY, lBeamStartZ)
                lProjection2 = TransformBy(faceStartX, faceStartY, faceStartZ, _Normal.X, _Normal.Y, _Normal.Z, lBeamEndX, lBeamEndY, lBeamEndZ)
                If Math.Abs(lProjection1 - lProjection2) > ClipPlaneIdentischToleranz Then
                    lTouchX = lBeamStartX + (lBeamEndX - lBeamStartX) * lProjection1 / (lProjection1 - lProjection2)
                    lTouchY = lBeamStartY + (lBeamEndY - lBeamStartY) * lProjection1 / (lProjection1 - lProjection2)
                    lTouchZ = lBeamStartZ + (lBeamEndZ - lBeamStartZ) * lProjection1 / (lProjection1 - lProjection2)
                    lLaengs = TransformBy(faceStartX, faceStartY, faceStartZ, pVektorLaengsX, pVektorLaengsY, pVektorLaengsZ, lTouchX, lTouchY, lTouchZ)
                    lQuer = TransformBy(faceStartX, faceStartY, faceStartZ, pVektorQuerX, pVektorQuerY, pVektorQuerZ, lTouchX, lTouchY, lTouchZ)
                    If lCounter = 1 Then
                        lStartLaengs = lLaengs
                        lStartQuer = lQuer
                    Else
                        lEndLaengs = lLaengs
                        lEndQuer = lQuer
                    End If
                Else
                    lDidTheWork = False
                End If
            Next
            If lDidTheWork Then
                ClearJoints(pBoolMinJoint0)
                ClearJoints(pBoolMaxJoint0)

                ' lNvl expressed in the 2D frame gives the direction TrimPolygon uses for the
                ' boundary line through each hit point.
                Dim lLaengsProjectionVektor As Double = lNvlX * pVektorLaengsX + lNvlY * pVektorLaengsY + lNvlZ * pVektorLaengsZ
                Dim lQuerProjectionVektor As Double = lNvlX * pVektorQuerX + lNvlY * pVektorQuerY + lNvlZ * pVektorQuerZ

                Dim lThatPolygon As AS_Face_vi.BoolPolygon = thatPolygon0
                Dim lTrimX As Double = 0.0
                Dim lJointCount As Integer = 0
                Dim lFirstJoint As AS_BoolPolyJoint = Nothing
                Dim lLastBoolJoint As AS_BoolPolyJoint = Nothing
                Dim lPairedJoint As AS_BoolPolyJoint = Nothing
                Dim lJointList0 As AS_BoolPolyJoint = Nothing

                ' Each open chain is trimmed at start and end against the min line and then the
                ' max line. A successful trim records a joint on that side's list at the trimmed
                ' position along the line, pointing at the chain's first or last vertex with the
                ' direction to walk. Later joints of the chain are paired with the first; a chain
                ' that got only one joint loses it again. The Count > 1 checks stop trimming once
                ' a chain is down to one vertex.
                Do While Not lThatPolygon Is Nothing
                    If Not lThatPolygon.IsClosed Then
                        lFirstJoint = Nothing
                        lPairedJoint = Nothing
                        If TrimPolygon(True, True, lThatPolygon, lLaengsProjectionVektor, lQuerProjectionVektor, lStartLaengs, lStartQuer, lTrimX) Then
                            lFirstJoint = Me.AddJoint(pBoolMinJoint0, lTrimX, True, True, lThatPolygon.Vertex0, Nothing)
                            lJointList0 = pBoolMinJoint0
                            lJointCount += 1
                        End If
                        If lThatPolygon.Count > 1 Then
                            If TrimPolygon(False, True, lThatPolygon, lLaengsProjectionVektor, lQuerProjectionVektor, lStartLaengs, lStartQuer, lTrimX) Then
                                lLastBoolJoint = AddJoint(pBoolMinJoint0, lTrimX, False, True, lThatPolygon.Vertex0.Prev, lFirstJoint)
                                If lFirstJoint Is Nothing Then
                                    lFirstJoint = lLastBoolJoint
                                    lJointList0 = pBoolMinJoint0
                                Else
                                    lPairedJoint = lLastBoolJoint
                                    lLastBoolJoint.SetPair(lFirstJoint)
                                End If
                                lJointCount += 1
                            End If
                        End If
                        If lThatPolygon.Count > 1 Then
                            If TrimPolygon(True, False, lThatPolygon, lLaengsProjectionVektor, lQuerProjectionVektor, lEndLaengs, lEndQuer, lTrimX) Then
                                lLastBoolJoint = AddJoint(pBoolMaxJoint0, lTrimX, True, False, lThatPolygon.Vertex0, lFirstJoint)
                                If lFirstJoint Is Nothing Then
                                    lFirstJoint = lLastBoolJoint
                                    lJointList0 = pBoolMaxJoint0
                                Else
                                    lPairedJoint = lLastBoolJoint
                                    lLastBoolJoint.SetPair(lFirstJoint)
                                End If
                                lJointCount += 1
                            End If
                        End If
                        If lThatPolygon.Count > 1 Then
                            If TrimPolygon(False, False, lThatPolygon, lLaengsProjectionVektor, lQuerProjectionVektor, lEndLaengs, lEndQuer, lTrimX) Then
                                lLastBoolJoint = AddJoint(pBoolMaxJoint0, lTrimX, False, False, lThatPolygon.Vertex0.Prev, lFirstJoint)
                                If lFirstJoint Is Nothing Then
                                    lFirstJoint = lLastBoolJoint
                                    lJointList0 = pBoolMaxJoint0
                                Else
                                    lPairedJoint = lLastBoolJoint
                                    lLastBoolJoint.SetPair(lFirstJoint)
                                End If
                                lJointCount += 1
                            End If
                        End If
                        If Not lFirstJoint Is Nothing AndAlso lPairedJoint Is Nothing Then
                            RemoveJoint(lJointList0, lFirstJoint)
                            lJointCount -= 1
                        End If
                    End If
                    ' Stops on the last chain so new polygons can be appended after it.
                    If lThatPolygon.Next Is Nothing Then Exit Do
                    lThatPolygon = lThatPolygon.Next
                Loop
                ' No joints means nothing needed joining: the result is True, open chains stay
                ' open and are left out of the clips.
                If lJointCount <= 0 Then
                    lReturnValue = True
                Else
                    Dim lCurrJoint As AS_BoolPolyJoint = Nothing
                    Dim lNewPolygon As BoolPolygon = New BoolPolygon
                    lThatPolygon.Next = lNewPolygon
                    lThatPolygon = lNewPolygon
                    lThatPolygon.IsClosed = False
                    Dim lIsMinJoint As Boolean = True
                    Dim lVertexCount As Integer = 0
                    Dim lStartJoint As AS_BoolPolyJoint = Nothing
                    Dim lNextJoint As AS_BoolPolyJoint = Nothing
                    ' Joints are used up two at a time. A walk picks a start joint on the current
                    ' side, copies the chain at the next joint through AddJointPolygon, follows
                    ' that joint's pair and switches sides when the pair lies on the other list.
                    ' Reaching the start joint again closes the new polygon, sets its Count and
                    ' the result True; if joints remain, a fresh polygon is begun.
                    For lJointCounter As Integer = 1 To lJointCount Step 2
                        If GetStartJoint(lIsMinJoint, pBoolMinJoint0, pBoolMaxJoint0, lStartJoint, lNextJoint) Then
                            If GetNextJoint(lIsMinJoint, pBoolMinJoint0, pBoolMaxJoint0, lCurrJoint, lNextJoint) Then
                                If Not lCurrJoint Is Nothing Then
                                    If lIsMinJoint Then
                                        RemoveJoint(pBoolMinJoint0, lCurrJoint)
                                    Else
                                        RemoveJoint(pBoolMaxJoint0, lCurrJoint)
                                    End If
                                End If
                                If Not lNextJoint Is Nothing AndAlso Not lNextJoint.PairJoint Is Nothing Then
                                    lCurrJoint = lNextJoint.PairJoint
                                    AddJointPolygon(lNextJoint, pBoolVertex0, pStartVertex, lThatPolygon, lVertexCount)
                                    If lIsMinJoint Then
                                        RemoveJoint(pBoolMinJoint0, lNextJoint)
                                    Else
                                        RemoveJoint(pBoolMaxJoint0, lNextJoint)
                                    End If
                                    If lNextJoint.IsMin <> lCurrJoint.IsMin Then
                                        lIsMinJoint = Not lIsMinJoint
                                    End If
                                Else
                                    If lIsMinJoint Then
                                        RemoveJoint(pBoolMinJoint0, lNextJoint)
                                    Else
                                        RemoveJoint(pBoolMaxJoint0, lNextJoint)
                                    End If
                                End If
                                If lCurrJoint Is lStartJoint Then
                                    lThatPolygon.IsClosed = True
                                    lThatPolygon.Count = lVertexCount
                                    lReturnValue = True
                                    If lJointCounter < lJointCount - 1 Then
                                        lNewPolygon = New BoolPolygon
                                        lVertexCount = 0
                                        lThatPolygon.Next = lNewPolygon
                                        lThatPolygon = lNewPolygon
                                        lThatPolygon.IsClosed = False
                                        If lIsMinJoint Then
                                            RemoveJoint(pBoolMinJoint0, lCurrJoint)
                                        Else
                                            RemoveJoint(pBoolMaxJoint0, lCurrJoint)
                                        End If
                                    End If
                                    lStartJoint = Nothing
                                    lCurrJoint = Nothing
                                End If
                            End If
                            lNextJoint = Nothing
                        End If
                    Next
                End If
            End If
        End If
        Return lReturnValue
    End Function
    ''' <summary>
    ''' Bestimmt den nächsten Joint.
    ''' </summary>
    ''' <param name="isMinJoint0">Gibt die Seite an, auf der gesucht wird.</param>
    ''' <param name="pBoolMinJoint0">Joints der Min-Seite.</param>
    ''' <param name="pBoolMaxJoint0">Joints der Max-Seite.</param>
    ''' <param name="currJoint">Der aktuelle Joint.</param>
    ''' <param name="nextJoint">Der nächste Joint.</param>
    ''' <returns>True, wenn ein nächster Joint gefunden wurde.</returns>
    ''' <remarks></remarks>
    Private Function GetNextJoint(ByRef isMinJoint0 As Boolean, pBoolMinJoint0 As AS_BoolPolyJoint, pBoolMaxJoint0 As AS_BoolPolyJoint, ByRef currJoint As AS_BoolPolyJoint, ByRef nextJoint As AS_BoolPolyJoint) As Boolean
        ' A nextJoint already supplied is kept; otherwise the neighbour of currJoint on its list
        ' is taken, Next on the min side and Prev on the max side. False when there is no current
        ' joint or the neighbour is the joint itself; a missing neighbour still gives True with
        ' nextJoint Nothing, which the caller checks.
        If Not nextJoint Is Nothing Then
            Return True
        ElseIf currJoint Is Nothing Then
            Return False
        Else
            If isMinJoint0 Then
                nextJoint = currJoint.Next
            Else
                nextJoint = currJoint.Prev
            End If
            If Not currJoint Is nextJoint Then
                Return True
            End If
            Return False
        End If
    End Function
    ''' <summary>
    ''' Sucht den Start-Joint und den folgenden Joint, zuerst auf der aktuellen Seite, dann auf der anderen.
    ''' </summary>
    ''' <param name="isMinJoint0">Gibt an, auf welcher Seite gesucht wird.</param>
    ''' <param name="pBoolMinJoint0">Joints der Min-Seite.</param>
    ''' <param name="pBoolMaxJoint0">Joints der Max-Seite.</param>
    ''' <param name="startJoint">Der erste gefundene Joint.</param>
    ''' <param name="nextJoint">Der folgende Joint.</param>
    ''' <returns>True, wenn ein Start-Joint vorhanden ist oder gefunden wurde.</returns>
    ''' <remarks></remarks>
    Private Function GetStartJoint(ByRef isMinJoint0 As Boolean, pBoolMinJoint0 As AS_BoolPolyJoint, _
                           pBoolMaxJoint0 As AS_BoolPolyJoint, ByRef startJoint As AS_BoolPolyJoint, ByRef nextJoint As AS_BoolPolyJoint) As Boolean
        Dim lFirstJoint As AS_BoolPolyJoint
        Dim lNextJoint As AS_BoolPolyJoint

        ' nextJoint is reset first. A walk under way keeps its startJoint and returns True.
        ' Otherwise the current side is tried, then the other: the min side from its head
        ' forwards, the max side from its tail backwards, and a side needs two distinct joints.
        ' isMinJoint0 is flipped for each side that fails, so after success it names the side the
        ' start was found on.
        nextJoint = Nothing
        If Not startJoint Is Nothing Then
            Return True
        End If

        For lCounter As Integer = 1 To 2
            lFirstJoint = Nothing : lNextJoint = Nothing
            If isMinJoint0 Then
                lFirstJoint = pBoolMinJoint0
                If Not lFirstJoint Is Nothing Then lNextJoint = lFirstJoint.Next
            ElseIf pBoolMaxJoint0 Is Nothing Then
                lFirstJoint = Nothing : lNextJoint = Nothing
            Else
                lFirstJoint = pBoolMaxJoint0.Prev
                If Not lFirstJoint Is Nothing Then lNextJoint = lFirstJoint.Prev
            End If
            If Not lFirstJoint Is Nothing AndAlso Not lNextJoint Is Nothing AndAlso Not lFirstJoint Is lNextJoint Then
                startJoint = lFirstJoint
                nextJoint = lNextJoint
                Return True
            End If
            isMinJoint0 = Not isMinJoint0
        Next
        Return False
    End Function
    ''' <summary>
    ''' Fügt die Vertizes des Polygons ab dem Vertex des Joints in das aktuelle BoolPolygon ein.
    ''' </summary>
    ''' <param name="pStartJoint">Joint, an dem begonnen wird.</param>
    ''' <param name="pBoolVertex0">Start aller BoolVertizes.</param>
    ''' <param name="pStartVertex">Startvertex des aktuellen Polygons.</param>
    ''' <param name="pCurrPolygon">Aktuelles Polygon</param>
    ''' <param name="vertexCount">Zähler der Vertizes des aktuellen Polygons.</param>
    ''' <remarks></remarks>
    Private Sub AddJointPolygon(ByRef pStartJoint As AS_BoolPolyJoint, pBoolVertex0 As AS_BoolVertex2d, _
                                ByRef pStartVertex As AS_BoolVertex2d, ByRef pCurrPolygon As BoolPolygon, ByRef vertexCount As Integer)
        Dim lCurrBoolVertex2d As AS_BoolVertex2d
        ' Copies vertices starting at the joint's vertex and walking Next or Prev as the joint's
        ' direction says, until a link is Nothing or the walk is back at that vertex. The first
        ' copy starts a new ring in the pool and becomes the polygon's Vertex0; the copies carry
        ' no rounded flag.
        lCurrBoolVertex2d = pStartJoint.Vertex
        Do
            If pCurrPolygon.Vertex0 Is Nothing Then
                pStartVertex = AddVertex(pBoolVertex0, pStartVertex, True, lCurrBoolVertex2d.X, lCurrBoolVertex2d.Y, False, False)
                pCurrPolygon.Vertex0 = pStartVertex
            Else
                AddVertex(pBoolVertex0, pStartVertex, False, lCurrBoolVertex2d.X, lCurrBoolVertex2d.Y, False, False)
            End If

            vertexCount += 1
            If pStartJoint.DirectionIsStartToEnd Then
                lCurrBoolVertex2d = lCurrBoolVertex2d.Next
            Else
                lCurrBoolVertex2d = lCurrBoolVertex2d.Prev
            End If
        Loop Until lCurrBoolVertex2d Is Nothing OrElse lCurrBoolVertex2d Is pStartJoint.Vertex
    End Sub
    ''' <summary>
    ''' Liefert den ersten oder den letzten Joint der Liste.
    ''' </summary>
    ''' <param name="pBoolJoint0">Anfang der Liste der Joints.</param>
    ''' <param name="pFromStart">True für den ersten, False für den letzten Joint.</param>
    ''' <remarks></remarks>
    Private Function GetJoint(ByRef pBoolJoint0 As AS_BoolPolyJoint, pFromStart As Boolean) As AS_BoolPolyJoint
        Dim lPolyJoint As AS_BoolPolyJoint
        ' An emptied list, whose head has Prev Nothing, yields Nothing; otherwise the head, or
        ' through Prev the tail.
        If pBoolJoint0 Is Nothing OrElse pBoolJoint0.Prev Is Nothing Then Return Nothing
        lPolyJoint = Nothing
        If pFromStart Then
            lPolyJoint = pBoolJoint0
        Else
            lPolyJoint = pBoolJoint0.Prev
        End If
        Return lPolyJoint
    End Function
    ''' <summary>
    ''' Kürzt das Polygon am Anfang oder am Ende auf die Grenzlinie durch (pPointX, pPointY).
    ''' </summary>
    ''' <param name="pTrimmStart">True, wenn der Anfang des Polygons gekürzt wird, False für das Ende.</param>
    ''' <param name="pIsMin">True für die Min-Seite, False für die Max-Seite.</param>
    ''' <param name="pPolygon">Das zu kürzende Polygon.</param>
    ''' <param name="pNvX">X-Komponente der Richtung der Grenzlinie.</param>
    ''' <param name="pNvY">Y-Komponente der Richtung der Grenzlinie.</param>
    ''' <param name="pPointX">X-Koordinate eines Punkts der Grenzlinie.</param>
    ''' <param name="pPointY">Y-Koordinate eines Punkts der Grenzlinie.</param>
    ''' <param name="pTrimX">Position des Schnittpunkts auf der Grenzlinie.</param>
    ''' <returns>True, wenn das Polygon gekürzt wurde.</returns>
    ''' <remarks></remarks>
    Private Function TrimPolygon(pTrimmStart As Boolean, pIsMin As Boolean, pPolygon As BoolPolygon, pNvX As Double, pNvY As Double, pPointX As Double, pPointY As Double, ByRef pTrimX As Double)
        Dim lThisVertex2d As AS_BoolVertex2d = Nothing, lNextThatVertex As AS_BoolVertex2d = Nothing
        Dim lProduct0 As Double = 0.0, lProduct1 As Double = 0.0, lReturnValue As Double = 0.0
        Dim lProduct As Double = 0.0
        Dim lRemoveVertex As Boolean = False, lFaktor As Double = 1.0, lTrimIsGoodConditioned As Boolean = False
        Dim lNvlClockX As Double, lNvlClockY As Double
        Dim lCounter2 As Integer, lCounter3 As Integer
        Dim lPolygon As AS_Face_vi.BoolPolygon
        ' (lNvlClockX, lNvlClockY) is the boundary direction turned by 90 degrees, and a vertex's
        ' side value is its offset along it from (pPointX, pPointY). lFaktor flips the sign for
        ' the max side, so on both sides a value below the tolerance marks a vertex to be trimmed.
        If Not pIsMin Then lFaktor = -1.0
        lNvlClockX = -pNvY
        lNvlClockY = pNvX
        ' From the chain's start, or end, each vertex on the cut side is moved onto the boundary
        ' when its neighbour lies clearly on the kept side, and removed otherwise; a first vertex
        ' already on the kept side stops the walk and gives False. Example, reading TransformBy as
        ' the offset's component along the axis as the reconstruction below does: boundary through
        ' (0,0) along (1,0); vertex (2,−1), neighbour (4,1) give side values −1 and 1, so pTrimX =
        ' 2 − (2 − 4)·0.5 = 3 and the vertex moves to (3,0).
        If pTrimmStart Then
            lCounter2 = 0
            lThisVertex2d = pPolygon.Vertex0
            For lVertexCounter As Integer = 0 To pPolygon.Count - 2
                lRemoveVertex = False
                lReturnValue = lFaktor * TransformBy(pPointX, pPointY, lNvlClockX, lNvlClockY, lThisVertex2d.X, lThisVertex2d.Y)
                If lReturnValue < ClipPlaneIdentischToleranz AndAlso Not lThisVertex2d.Next Is Nothing Then
                    lNextThatVertex = lThisVertex2d.Next
                    lProduct = lFaktor * TransformBy(pPointX, pPointY, lNvlClockX, lNvlClockY, lNextThatVertex.X, lNextThatVertex.Y)
                    If lProduct > ClipPlaneIdentischToleranz And lProduct > lReturnValue + ClipPlaneIdentischToleranz Then
                        lProduct0 = TransformBy(pPointX, pPointY, pNvX, pNvY, lThisVertex2d.X, lThisVertex2d.Y)
                        lProduct1 = TransformBy(pPointX, pPointY, pNvX, pNvY, lNextThatVertex.X, lNextThatVertex.Y)
                        pTrimX = lProduct0 - (lProduct0 - lProduct1) * (lReturnValue / (lReturnValue - lProduct))
                        lThisVertex2d.X = pPointX + pTrimX * pNvX
                        lThisVertex2d.Y = pPointY + pTrimX * pNvY
                        lTrimIsGoodConditioned = True
                        Exit For
                    Else
                        RemoveVertex(pPolygon.Vertex0, lThisVertex2d)
                        lRemoveVertex = True
                        lCounter2 += 1
                    End If
                Else
                    Exit For
                End If
                If Not lRemoveVertex Then
                    lThisVertex2d = lThisVertex2d.Next
                End If
            Next
            ' Count drops by the number of vertices removed.
            lPolygon = pPolygon
            lPolygon.Count = lPolygon.Count - lCounter2
        Else
            lCounter3 = 0
            lThisVertex2d = pPolygon.Vertex0.Prev
            For lVertexCounter4 As Integer = 0 To pPolygon.Count - 2
                lRemoveVertex = False
                lReturnValue = lFaktor * TransformBy(pPointX, pPointY, lNvlClockX, lNvlClockY, lThisVertex2d.X, lThisVertex2d.Y)
                If lReturnValue < ClipPlaneIdentischToleranz AndAlso Not lThisVertex2d.Prev Is Nothing Then
                    lNextThatVertex = lThisVertex2d.Prev
                    lProduct = lFaktor * TransformBy(pPointX, pPointY, lNvlClockX, lNvlClockY, lNextThatVertex.X, lNextThatVertex.Y)
                    If lProduct > ClipPlaneIdentischToleranz And lProduct > lReturnValue + ClipPlaneIdentischToleranz Then
                        lProduct0 = TransformBy(pPointX, pPointY, pNvX, pNvY, lThisVertex2d.X, lThisVertex2d.Y)
                        lProduct1 = TransformBy(pPointX, pPointY, pNvX, pNvY, lNextThatVertex.X, lNextThatVertex.Y)
                        pTrimX = lProduct0 - (lProduct0 - lProduct1) * (lReturnValue / (lReturnValue - lProduct))
                        lThisVertex2d.X = pPointX + pTrimX * pNvX
                        lThisVertex2d.Y = pPointY + pTrimX * pNvY
                        lTrimIsGoodConditioned = True
                        Exit For
                    Else
                        RemoveVertex(pPolygon.Vertex0, lThisVertex2d)
                        lRemoveVertex = True
                        lCounter3 += 1
                        ' After removing the last vertex the walk restarts from the new tail,
                        ' Vertex0.Prev.
                        lThisVertex2d = pPolygon.Vertex0.Prev
                    End If
                Else
                    Exit For
                End If
                If Not lRemoveVertex Then
                    lThisVertex2d = lThisVertex2d.Prev
                End If
            Next
            lPolygon = pPolygon
            lPolygon.Count = lPolygon.Count - lCounter3
        End If
        Return lTrimIsGoodConditioned
    End Function
    Public Function AddJoint(ByRef pBoolJoint0 As AS_BoolPolyJoint, ByVal pX As Double, ByVal pDirectionIsStartToEnd As Boolean, ByVal pIsMin As Boolean, _
                             ByVal pVertex As AS_BoolVertex2d, ByRef pFirstJoint As AS_BoolPolyJoint) As AS_BoolPolyJoint
        ' Keeps the joint list ascending by X, the position along the boundary line, with the same
        ' pooling and tail-swap scheme as AddX. Since joints carry data, a swap moves X,
        ' direction, vertex and pair together and repairs the partner's PairJoint link; the ByRef
        ' pFirstJoint follows its data when swapped, and the result is the node that finally holds
        ' the new joint.
        Dim lInsertBoolJoint As AS_BoolPolyJoint = Nothing, lPolyJoint As AS_BoolPolyJoint = Nothing
        Dim lPrevBoolJoint As AS_BoolPolyJoint
        Dim lLastBoolJoint As AS_BoolPolyJoint
        If pBoolJoint0 Is Nothing Then
            pBoolJoint0 = New AS_BoolPolyJoint(pX, pDirectionIsStartToEnd, pVertex, pIsMin)
            pBoolJoint0.OrigPrev = pBoolJoint0
            pBoolJoint0.OrigNext = Nothing
            pBoolJoint0.OrigIndex = 0
            pBoolJoint0.Prev = pBoolJoint0
            pBoolJoint0.Next = Nothing
            lPolyJoint = pBoolJoint0
        ElseIf pBoolJoint0.Prev Is Nothing Then
            pBoolJoint0.Cange(pX, pDirectionIsStartToEnd, pVertex, Nothing)
            pBoolJoint0.Prev = pBoolJoint0
            pBoolJoint0.Next = Nothing
            lPolyJoint = pBoolJoint0
        Else
            lPrevBoolJoint = pBoolJoint0.Prev
            If lPrevBoolJoint.OrigNext Is Nothing Then
                If pX < lPrevBoolJoint.X Then
                    lInsertBoolJoint = New AS_BoolPolyJoint(lPrevBoolJoint.X, lPrevBoolJoint.DirectionIsStartToEnd, lPrevBoolJoint.Vertex, lPrevBoolJoint.IsMin)
                    If Not lPrevBoolJoint.PairJoint Is Nothing Then
                        lInsertBoolJoint.PairJoint = lPrevBoolJoint.PairJoint
                        lPrevBoolJoint.PairJoint.PairJoint = lInsertBoolJoint
                    End If
                    lPrevBoolJoint.Cange(pX, pDirectionIsStartToEnd, pVertex, Nothing)
                    lPolyJoint = lPrevBoolJoint
                    If lPrevBoolJoint Is pFirstJoint Then
                        pFirstJoint = lInsertBoolJoint
                    End If
                Else
                    lInsertBoolJoint = New AS_BoolPolyJoint(pX, pDirectionIsStartToEnd, pVertex, pIsMin)
                    lPolyJoint = lInsertBoolJoint
                End If
                lInsertBoolJoint.OrigIndex = lPrevBoolJoint.OrigIndex + 1
                lInsertBoolJoint.OrigNext = Nothing
                lInsertBoolJoint.OrigPrev = lPrevBoolJoint
                pBoolJoint0.OrigPrev = lInsertBoolJoint
                lPrevBoolJoint.OrigNext = lInsertBoolJoint
            Else
                lInsertBoolJoint = lPrevBoolJoint.OrigNext
                If pX < lPrevBoolJoint.X Then
                    lInsertBoolJoint.Cange(lPrevBoolJoint.X, lPrevBoolJoint.DirectionIsStartToEnd, lPrevBoolJoint.Vertex, lPrevBoolJoint.PairJoint)
                    If Not lPrevBoolJoint.PairJoint Is Nothing Then lPrevBoolJoint.PairJoint.PairJoint = lInsertBoolJoint
                    lPrevBoolJoint.Cange(pX, pDirectionIsStartToEnd, pVertex, Nothing)
                    lPolyJoint = lPrevBoolJoint
                    If lPrevBoolJoint Is pFirstJoint Then
                        pFirstJoint = lInsertBoolJoint
                    End If
                Else
                    lInsertBoolJoint.Cange(pX, pDirectionIsStartToEnd, pVertex, Nothing)
                    lPolyJoint = lInsertBoolJoint
                End If
            End If
            lInsertBoolJoint.Next = Nothing
            lInsertBoolJoint.Prev = lPrevBoolJoint
            lPrevBoolJoint.Next = lInsertBoolJoint
            pBoolJoint0.Prev = lInsertBoolJoint
            lLastBoolJoint = lInsertBoolJoint.Prev
            Dim lBackUp As Double = 0.0
            Dim lIsMinBackup As Boolean = False
            Dim lVertexBackup As AS_BoolVertex2d = Nothing
            Dim lPairJointBackup As AS_BoolPolyJoint = Nothing
            Dim lPrevPairJoint As AS_BoolPolyJoint = Nothing
            Dim lNextPairJoint As AS_BoolPolyJoint = Nothing
            ' Moves the new entry towards the head until its predecessor's X is not larger.
            Do Until lLastBoolJoint Is pBoolJoint0
                If lLastBoolJoint.X < lLastBoolJoint.Prev.X Then
                    lPrevPairJoint = lLastBoolJoint.PairJoint
                    lNextPairJoint = lLastBoolJoint.Prev.PairJoint
                    lBackUp = lLastBoolJoint.X
                    lIsMinBackup = lLastBoolJoint.DirectionIsStartToEnd
                    lVertexBackup = lLastBoolJoint.Vertex
                    lPairJointBackup = lLastBoolJoint.PairJoint

                    lLastBoolJoint.X = lLastBoolJoint.Prev.X
                    lLastBoolJoint.DirectionIsStartToEnd = lLastBoolJoint.Prev.DirectionIsStartToEnd
                    lLastBoolJoint.Vertex = lLastBoolJoint.Prev.Vertex
                    lLastBoolJoint.PairJoint = lLastBoolJoint.Prev.PairJoint

                    lLastBoolJoint.Prev.X = lBackUp
                    lLastBoolJoint.Prev.DirectionIsStartToEnd = lIsMinBackup
                    lLastBoolJoint.Prev.Vertex = lVertexBackup
                    lLastBoolJoint.Prev.PairJoint = lPairJointBackup
                    If Not lPrevPairJoint Is Nothing Then lPrevPairJoint.PairJoint = lLastBoolJoint.Prev
                    If Not lNextPairJoint Is Nothing Then lNextPairJoint.PairJoint = lLastBoolJoint
                    lPolyJoint = lLastBoolJoint.Prev

                    'Der erste Joint wandert mit dem getauschten Eintrag.
                    If lLastBoolJoint Is pFirstJoint Then
                        pFirstJoint = lLastBoolJoint.Prev
                    ElseIf lLastBoolJoint.Prev Is pFirstJoint Then
                        pFirstJoint = lLastBoolJoint
                    End If
                Else
                    Exit Do
                End If
                lLastBoolJoint = lLastBoolJoint.Prev
            Loop

        End If
        Return lPolyJoint
    End Function
    Public Sub ClearJoints(pBoolJoint0 As AS_BoolPolyJoint)
        If pBoolJoint0 Is Nothing Then Exit Sub
        pBoolJoint0.Next = Nothing
        pBoolJoint0.Prev = Nothing
    End Sub
    Public Sub ReverseNormal()
        ' Flips only the working normal; ReverseOrigNormal flips the original one, and a Transform
        ' without refresh recomputes the working normal from the original.
        _Normal.X = -_Normal.X
        _Normal.Y = -_Normal.Y
        _Normal.Z = -_Normal.Z
    End Sub
    Public Sub ReverseOrigNormal()
        _Normal.OrigX = -_Normal.OrigX
        _Normal.OrigY = -_Normal.OrigY
        _Normal.OrigZ = -_Normal.OrigZ
    End Sub
    Public Sub AddSamePlaneFace(pFace As AS_Face_vi)
        Dim lSamePlane As AS_SamePlane, lFoundFace As Boolean, lLastSamePlaneFace As AS_SamePlane, lNextSamePlaneFace As AS_SamePlane
        ' A head whose Prev names the tail, reused when Prev is Nothing; a face already on the
        ' list is not added twice.
        If _SamePlaneFace0 Is Nothing Then
            _SamePlaneFace0 = New AS_SamePlane
            _SamePlaneFace0.Face = pFace
            _SamePlaneFace0.Prev = _SamePlaneFace0
            _SamePlaneFace0.Next = Nothing
        ElseIf _SamePlaneFace0.Prev Is Nothing Then
            _SamePlaneFace0.Face = pFace
            _SamePlaneFace0.Prev = _SamePlaneFace0
            _SamePlaneFace0.Next = Nothing
        Else
            lSamePlane = _SamePlaneFace0
            lFoundFace = False
            Do While Not lSamePlane Is Nothing
                If lSamePlane.Face Is pFace Then
                    lFoundFace = True
                    Exit Do
                Else
                    lSamePlane = lSamePlane.Next
                End If
            Loop
            If Not lFoundFace Then
                lLastSamePlaneFace = _SamePlaneFace0.Prev
                lNextSamePlaneFace = New AS_SamePlane
                lNextSamePlaneFace.Face = pFace
                lNextSamePlaneFace.Next = Nothing
                lNextSamePlaneFace.Prev = lLastSamePlaneFace
                lLastSamePlaneFace.Next = lNextSamePlaneFace
                _SamePlaneFace0.Prev = lNextSamePlaneFace
            End If
        End If
    End Sub
    Public Sub ClearSamePlaneFaces()
        ' Only the head is reset; the other nodes become unreachable, and HasSamePlaneFaces and
        ' AddSamePlaneFace read the head as empty.
        If Not _SamePlaneFace0 Is Nothing Then
            _SamePlaneFace0.Face = Nothing
            _SamePlaneFace0.Prev = Nothing
            _SamePlaneFace0.Next = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Bestimmt den originalen Normalenvektor aus den ersten drei Punkten des ersten Polygons, die nicht
    ''' zusammenfallen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateOrigVektor()
        ' Works on the original coordinates of the first polygon, which must exist. It takes the
        ' first vertex, then the first later vertex farther than IdentischToleranz from it, then
        ' the first vertex after that which is farther from the second and for which
        ' GetNormalVektor returns 0. If no such triple turns up, the original normal stays as it
        ' was.
        With _Polygon0
            Dim lX1 As Double = 0.0, lY1 As Double = 0.0, lZ1 As Double = 0.0
            Dim lX2 As Double = 0.0, lY2 As Double = 0.0, lZ2 As Double = 0.0
            Dim lX As Double = 0.0, lY As Double = 0.0, lZ As Double = 0.0
            Dim lVertex As Vertex = .Vertex0
            Dim lCounter As Integer = 0
            For lCounter1 As Integer = 0 To .Count - 1
                Select Case lCounter
                    Case 0
                        lX1 = lVertex.OrigX : lY1 = lVertex.OrigY : lZ1 = lVertex.OrigZ : lCounter = 1
                    Case 1
                        If Distance3d(lX1, lY1, lZ1, lVertex.OrigX, lVertex.OrigY, lVertex.OrigZ) > IdentischToleranz Then
                            lX2 = lVertex.OrigX : lY2 = lVertex.OrigY : lZ2 = lVertex.OrigZ
                            lCounter = 2
                        End If
                    Case 2
                        If Distance3d(lX2, lY2, lZ2, lVertex.OrigX, lVertex.OrigY, lVertex.OrigZ) > IdentischToleranz Then
                            If GetNormalVektor(lX1, lY1, lZ1, lX2, lY2, lZ2, lVertex.OrigX, lVertex.OrigY, lVertex.OrigZ, lX, lY, lZ, IdentischToleranz) = 0 Then
                                _Normal.OrigX = lX : _Normal.OrigY = lY : _Normal.OrigZ = lZ
                                Exit Sub
                            End If
                        End If
                End Select
                lVertex = lVertex.Next
            Next
        End With
    End Sub
    ''' <summary>
    ''' Ändert den Original-Vektor der Fläche.
    ''' </summary>
    ''' <param name="pNvX">X-Komponente</param>
    ''' <param name="pNvY">Y-Komponente</param>
    ''' <param name="pNvZ">Z-Komponente des neuen Vektors</param>
    ''' <remarks></remarks>
    Public Sub SetOrigVektor(pNvX As Double, pNvY As Double, pNvZ As Double)
        _Normal.OrigX = pNvX : _Normal.OrigY = pNvY : _Normal.OrigZ = pNvZ
    End Sub
    ''' <summary>
    ''' Ordnet die Löcher den Außenlinien zu, in denen sie liegen, und sortiert die Polygone so, dass jedes
    ''' Loch auf seine Außenlinie folgt.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortHoles()
        ' Nothing to sort with fewer than two polygons, without a valid start point or when the
        ' in-plane axes cannot be derived.
        If _Count < 2 Then Exit Sub
        Dim lX As Double = 0.0, lY As Double = 0.0, lZ As Double = 0.0
        Dim lReplaced As Boolean = False
        Dim lSortArea As AS_SortArea, lIsHole As Boolean, lSortAreas As ArrayList
        Dim lX0 As Double, lY0 As Double, lZ0 As Double, lMaxX As Double, lMaxY As Double, lMinX As Double, lMinY As Double
        Dim lPolygonScreenX As Double, lPolygonScreenY As Double
        Dim lOld2dboundingbox As AS_BoundingBox2d, lPolyline As AS_Polyline, lHolepolygons As ArrayList, lIsHoleCount As Integer
        If Not GetStartPoint(lX, lY, lZ) Then Exit Sub
        Dim lNvlMinX_Z As Double = 0.0, lNvlMinY_Z As Double = 0.0, lNvlMaxZ_Z As Double = 0.0, lNvlClockX As Double = 0.0, lNvlClockY As Double = 0.0, lNvlClockZ As Double = 0.0
        ' Same axes as Transform and Process, with the first vertex as 2D origin.
        If Math.Abs(NormalX) < Cos(45) Then
            lNvlMinX_Z = 1 : lNvlMinY_Z = 0 : lNvlMaxZ_Z = 0
        Else
            lNvlMinX_Z = 0 : lNvlMinY_Z = 0 : lNvlMaxZ_Z = 1
        End If
        If GetNormalVektor(-NormalX, -NormalY, -NormalZ, 0, 0, 0, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lNvlClockX, lNvlClockY, lNvlClockZ, IdentischToleranz) <> 0 OrElse _
           GetNormalVektor(NormalX, NormalY, NormalZ, 0, 0, 0, lNvlClockX, lNvlClockY, lNvlClockZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, IdentischToleranz) <> 0 Then Exit Sub
        lX0 = 0.0 : lY0 = 0.0 : lZ0 = 0.0
        lPolygonScreenX = 0.0 : lPolygonScreenY = 0.0
        lMinX = 0.0 : lMaxX = 0.0 : lMinY = 0.0 : lMaxY = 0.0
        lIsHole = False
        lSortAreas = New ArrayList
        lHolepolygons = New ArrayList
        _CurrPolygon = _Polygon0
        For lPolygonCounter As Integer = 0 To _Count - 1
            ' Polygons with fewer than three vertices get no record, so they drop out of the chain
            ' if it is rebuilt below.
            If _CurrPolygon.Count > 2 Then
                lSortArea = Nothing
                lPolyline = New AS_Polyline
                ' PopO/PopNext read the working coordinates through the shared vertex cursor.
                PopO(lX0, lY0, lZ0)
                For lVertexCounter As Integer = 0 To _CurrPolygon.Count - 1
                    lPolygonScreenX = TransformBy(lX, lY, lZ, lNvlMinX_Z, lNvlMinY_Z, lNvlMaxZ_Z, lX0, lY0, lZ0)
                    lPolygonScreenY = TransformBy(lX, lY, lZ, lNvlClockX, lNvlClockY, lNvlClockZ, lX0, lY0, lZ0)
                    If lVertexCounter = 0 Then
                        lMinX = lPolygonScreenX : lMinY = lPolygonScreenY
                        lMaxX = lPolygonScreenX : lMaxY = lPolygonScreenY
                    Else
                        lMinX = Math.Min(lPolygonScreenX, lMinX) : lMinY = Math.Min(lPolygonScreenY, lMinY)
                        lMaxX = Math.Max(lPolygonScreenX, lMaxX) : lMaxY = Math.Max(lPolygonScreenY, lMaxY)
                    End If
                    lPolyline.Add(New AS_Vertex2d(lPolygonScreenX, lPolygonScreenY))
                    PopNext(lX0, lY0, lZ0)
                Next
                lPolyline.Close()
                lOld2dboundingbox = New AS_BoundingBox2d(lMaxX, lMinX, lMaxY, lMinY)
                lSortArea.Polyline = lPolyline
                lSortArea.Boundingbox = lOld2dboundingbox
                lSortArea.OrigIndex = lPolygonCounter
                lSortArea.OrigPolygon = _CurrPolygon
                ' Holes start unassigned (−1); lIsHole is set when the first polygon is an
                ' outline.
                If _CurrPolygon.IsHole Then
                    lSortArea.HoleIsInOrigIndex = -1
                    lHolepolygons.Add(lSortArea)
                Else
                    If lPolygonCounter = 0 Then
                        lIsHole = True
                    End If
                    lSortAreas.Add(lSortArea)
                End If
            End If
            _CurrPolygon = _CurrPolygon.Next
        Next
        If lHolepolygons.Count = 0 Then Exit Sub
        ' When the only outline is the first polygon, every hole already follows it, so the order
        ' stays as it is.
        If lSortAreas.Count = 1 AndAlso lIsHole Then
            Exit Sub
        End If
        lReplaced = False
        For lPolygonCounter As Integer = 0 To lHolepolygons.Count - 1
            Dim lHoleArea As AS_SortArea = lHolepolygons.Item(lPolygonCounter)
            lIsHoleCount = 0
            'Das Loch in einer Fläche suchen.
            For Each lSortArea1 As AS_SortArea In lSortAreas
                ' A hole is assigned to an outline whose 2D box overlaps its own when exactly one
                ' such outline exists; the scan stops at the second.
                If lHoleArea.Boundingbox.Overlaps(lSortArea1.Boundingbox, IdentischToleranz) Then
                    lIsHoleCount += 1
                    If lIsHoleCount = 1 Then
                        lHoleArea.HoleIsInOrigIndex = lSortArea1.OrigIndex : lHolepolygons.Item(lPolygonCounter) = lHoleArea
                    Else
                        Exit For
                    End If
                End If
            Next
            'Wenn mehrere Boxen das Loch berühren, entscheidet die Überlappung der Polylines.
            If lIsHoleCount > 1 Then
                ' With several candidates the first outline whose polyline overlaps the hole's
                ' polyline wins; if none does the hole stays unassigned.
                For Each lSortArea2 As AS_SortArea In lSortAreas
                    If lHoleArea.Boundingbox.Overlaps(lSortArea2.Boundingbox, IdentischToleranz) Then
                        lHoleArea.HoleIsInOrigIndex = -1
                        If lHoleArea.Polyline.Overlaps(lSortArea2.Polyline, IdentischToleranz) Then
                            lHoleArea.HoleIsInOrigIndex = lSortArea2.OrigIndex
                            lHolepolygons.Item(lPolygonCounter) = lHoleArea
                            Exit For
                        End If
                    End If
                Next
            End If
            If lHoleArea.HoleIsInOrigIndex > -1 Then lReplaced = True
        Next
        ' Rebuilds the chain from the same Polygon nodes: each outline followed by its holes, then
        ' the unassigned holes, with _Count recounted. If no hole was assigned the chain is left
        ' untouched.
        If lReplaced Then
            Dim lNeueLochPolygons As New ArrayList
            For Each lSortArea3 As AS_SortArea In lSortAreas
                lNeueLochPolygons.Add(lSortArea3.OrigPolygon)
                For Each lSortArea4 As AS_SortArea In lHolepolygons
                    If lSortArea3.OrigIndex = lSortArea4.HoleIsInOrigIndex Then
                        lNeueLochPolygons.Add(lSortArea4.OrigPolygon)
                    End If
                Next
            Next
            For Each lSortArea5 As AS_SortArea In lHolepolygons
                If lSortArea5.HoleIsInOrigIndex = -1 Then
                    lNeueLochPolygons.Add(lSortArea5.OrigPolygon)
                End If
            Next
            _Polygon0 = Nothing
            _CurrPolygon = Nothing
            _Count = 0
            For Each lneuPolygon As Polygon In lNeueLochPolygons
                If _CurrPolygon Is Nothing Then
                    _Polygon0 = lneuPolygon
                Else
                    _CurrPolygon.Next = lneuPolygon
                End If
                _CurrPolygon = lneuPolygon
                _CurrPolygon.Next = Nothing
                _Count += 1
            Next
        End If
    End Sub
    ''' <summary>
    ''' Prüft, ob die 2D-Begrenzungsbox die Ebene durch (pPX, pPY, pPZ) mit der Normalen (pVektorX, 
    ''' pVektorY, pVektorZ) berührt oder schneidet.
    ''' </summary>
    ''' <param name="pPX">X-Koordinate eines Punkts der Ebene.</param>
    ''' <param name="pPY">Y-Koordinate eines Punkts der Ebene.</param>
    ''' <param name="pPZ">Z-Koordinate eines Punkts der Ebene.</param>
    ''' <param name="pVektorX">X-Komponente der Normalen.</param>
    ''' <param name="pVektorY">Y-Komponente der Normalen.</param>
    ''' <param name="pVektorZ">Z-Komponente der Normalen.</param>
    ''' <param name="pToleranz">Toleranz.</param>
    ''' <returns>False, wenn alle Eckpunkte der Box auf derselben Seite der Ebene liegen.</returns>
    ''' <remarks></remarks>
    Public Function BoudingBox2dTouches(pPX As Double, pPY As Double, pPZ As Double, pVektorX As Double, pVektorY As Double, pVektorZ As Double, pToleranz As Double) As Boolean
        ' Signed offset of the rectangle's centre from the plane; within pToleranz it touches.
        ' Otherwise the result is False only when all four corners lie beyond pToleranz on the
        ' centre's side. Example: plane z = 0 with normal (0,0,1) and corners at z 1, 1, 2, 2,
        ' centre 1.5, tolerance 0.01: False; with one corner at z 0: True.
        Dim lProjection As Double = TransformBy(pPX, pPY, pPZ, pVektorX, pVektorY, pVektorZ, _Box2d.MiddleX, _Box2d.MiddleY, _Box2d.MiddleZ)
        If Math.Abs(lProjection) < pToleranz Then Return True
        If lProjection > 0.0 Then
            lProjection = TransformBy(pPX, pPY, pPZ, pVektorX, pVektorY, pVektorZ, _Box2d.PX(0), _Box2d.PY(0), _Box2d.PZ(0))
            If lProjection > pToleranz Then
                lProjection = TransformBy(pPX, pPY, pPZ, pVektorX, pVektorY, pVektorZ, _Box2d.PX(1), _Box2d.PY(1), _Box2d.PZ(1))
                If lProjection > pToleranz Then
                    lProjection = TransformBy(pPX, pPY, pPZ, pVektorX, pVektorY, pVektorZ, _Box2d.PX(2), _Box2d.PY(2), _Box2d.PZ(2))
                    If lProjection > pToleranz Then
                        lProjection = TransformBy(pPX, pPY, pPZ, pVektorX, pVektorY, pVektorZ, _Box2d.PX(3), _Box2d.PY(3), _Box2d.PZ(3))
                        If lProjection > pToleranz Then
                            Return False
                        End If
                    End If
                End If
            End If
            Return True
        Else
            lProjection = TransformBy(pPX, pPY, pPZ, pVektorX, pVektorY, pVektorZ, _Box2d.PX(0), _Box2d.PY(0), _Box2d.PZ(0))
            If lProjection < -pToleranz Then
                lProjection = TransformBy(pPX, pPY, pPZ, pVektorX, pVektorY, pVektorZ, _Box2d.PX(1), _Box2d.PY(1), _Box2d.PZ(1))
                If lProjection < -pToleranz Then
                    lProjection = TransformBy(pPX, pPY, pPZ, pVektorX, pVektorY, pVektorZ, _Box2d.PX(2), _Box2d.PY(2), _Box2d.PZ(2))
                    If lProjection < -pToleranz Then
                        lProjection = TransformBy(pPX, pPY, pPZ, pVektorX, pVektorY, pVektorZ, _Box2d.PX(3), _Box2d.PY(3), _Box2d.PZ(3))
                        If lProjection < -pToleranz Then
                            Return False
                        End If
                    End If
                End If
            End If
            Return True
        End If
    End Function
    Public Sub CheckRoundedEdges(pFacePrev As AS_Face_vi, pIndex As Integer, pIndexPrev As Integer)
        ' Compares the original normals; when they are closer than EdgeIsRoundedValue, the vertex
        ' at pIndex of this face's first polygon and the one at pIndexPrev of pFacePrev's first
        ' polygon are both marked rounded.
        If Distance3d(_Normal.OrigX, _Normal.OrigY, _Normal.OrigZ, pFacePrev.NormalOrigX, pFacePrev.NormalOrigY, pFacePrev.NormalOrigZ) < EdgeIsRoundedValue Then
            SetEdgeRounded(pIndex)
            pFacePrev.SetEdgeRounded(pIndexPrev)
        End If
    End Sub
    ''' <summary>
    ''' Bestimmt, ob der Punkt in der Projektion auf die Fläche innerhalb einer Außenlinie und außerhalb
    ''' aller Löcher liegt.
    ''' </summary>
    ''' <param name="pPoint">Der zu prüfende Punkt.</param>
    ''' <returns>True, wenn der Punkt innerhalb der Fläche liegt.</returns>
    ''' <remarks></remarks>
    Public Function RayIsInside(pPoint As AS_Point3d, ByRef pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, pToleranz As Double) As Boolean
        ' Works on original coordinates: each vertex is expressed along the import system's X and
        ' Y vectors relative to pPoint, so pPoint itself sits at (0,0) in that view. Only polygons
        ' with more than three vertices are tested.
        Dim lIsInsideOther As Boolean = False
        Dim lIsInsideHole As Boolean = False
        Dim lX0 As Double = 0.0, lY0 As Double = 0.0, lZ As Double = 0.0
        Dim lPolygonScreenX As Double = 0.0, lPolygonScreenY As Double = 0.0
        _CurrPolygon = _Polygon0
        For lPolygonCounter As Integer = 0 To _Count - 1
            If _CurrPolygon.Count > 3 Then
                Dim lSurfaceStartVertex As AS_Polyline = New AS_Polyline
                PopOrigO(lX0, lY0, lZ)
                For lVertexCounter As Integer = 0 To _CurrPolygon.Count - 1
                    lPolygonScreenX = TransformBy(pPoint.X, pPoint.Y, pPoint.Z, pImportKoordinaten.VektorX_X, pImportKoordinaten.VektorX_Y, pImportKoordinaten.VektorX_Z, lX0, lY0, lZ)
                    lPolygonScreenY = TransformBy(pPoint.X, pPoint.Y, pPoint.Z, pImportKoordinaten.VektorY_X, pImportKoordinaten.VektorY_Y, pImportKoordinaten.VektorY_Z, lX0, lY0, lZ)
                    lSurfaceStartVertex.Add(New AS_Vertex2d(lPolygonScreenX, lPolygonScreenY))
                    PopOrigNext(lX0, lY0, lZ)
                Next
                lSurfaceStartVertex.Close()
                ' Holes use zero tolerance for the inside test and outlines pToleranz; a point on
                ' an edge counts as inside neither. The result is True when the point lies inside
                ' some outline and in no hole, whichever outline that hole belongs to.
                If _CurrPolygon.IsHole Then
                    If lSurfaceStartVertex.PunktInnerhalb(New AS_Point2d(0, 0), 0) AndAlso Not lSurfaceStartVertex.PunktIsAufLinie(New AS_Point2d(0, 0), pToleranz) Then
                        lIsInsideHole = True
                    End If
                Else
                    If lSurfaceStartVertex.PunktInnerhalb(New AS_Point2d(0, 0), pToleranz) AndAlso Not lSurfaceStartVertex.PunktIsAufLinie(New AS_Point2d(0, 0), pToleranz) Then
                        lIsInsideOther = True
                    End If
                End If
            End If
            _CurrPolygon = _CurrPolygon.Next
        Next
        If lIsInsideOther AndAlso Not lIsInsideHole Then Return True
        Return False
    End Function
End Class
