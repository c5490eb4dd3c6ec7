' Keeps an ordered, optionally closed list of Bezier knots, each with a previous and a next
' handle, and flattens it into an AS_Polyline of straight points for drawing, measuring and
' export. Most edits rebuild the list through Add, which stores on the preceding knot the unit
' direction and length of the segment to the new knot and drops knots that coincide with it. Close
' then adds the wrap-around segment and the signed area. Createpolyline first places handles by
' knot type when asked, then tessellates every segment into _Polyline. Readers such as Getlines,
' GetKnots, GetFaces and the offset builders need Createpolyline to have run after the last edit,
' while the import and export methods translate knot types to codes 0 to 6 and radius types to
' codes 0 to 2.
Option Strict Off
Option Explicit On 

Imports System.Math
Imports Tao.OpenGl.Gl
Imports Tao.OpenGl.Glu

Public Class AS_BisetPolyline

    ''' <summary>
    ''' Knots in path order. Each knot's nvX, nvY and Laenge describe the segment to the knot after
    ''' it; Add fills them for every knot except the last, and Close fills the last one for a closed
    ''' path.
    ''' </summary>
    Private _Knots As ArrayList
    ''' <summary>
    ''' Flattened result of Createpolyline. It is rebuilt only there, so edits to _Knots leave it
    ''' showing the previous shape until Createpolyline runs again.
    ''' </summary>
    Private _Polyline As AS_Polyline
    Private _Visible As Boolean
    ''' <summary>
    ''' Close sets this only when more than two knots exist; Clear, SetKnots and DeleteMarkierte
    ''' (below three knots) reset it, and the IsClosed property writes it directly.
    ''' </summary>
    Private _IsClosed As Boolean
    ''' <summary>
    ''' Signed area from the last Close, positive for a counter-clockwise outline in a y-up frame;
    ''' several methods call ReversDirection when it is negative.
    ''' </summary>
    Private _Area As Double
    ''' <summary>
    ''' Running path length: Add accumulates segment lengths as knots arrive and Close adds the
    ''' closing segment.
    ''' </summary>
    Private _Lenght As Double
    ''' <summary>
    ''' The four bounds are reset and recomputed from the tessellated points in Createpolyline and
    ''' stay 0 when it produces no points.
    ''' </summary>
    Private _MinX As Double
    Private _MaxX As Double
    Private _MinY As Double
    Private _MaxY As Double
    ''' <summary>
    ''' Trim direction chosen by TrimmenMarkieren in marking mode; later non-marking calls,
    ''' including the one inside Trimmen, reuse it.
    ''' </summary>
    Private _TrimmenNachVorn As Boolean

    Public ReadOnly Property MinX() As Double
        Get
            MinX = _MinX
        End Get
    End Property

    Public ReadOnly Property MaxX() As Double
        Get
            MaxX = _MaxX
        End Get
    End Property

    Public ReadOnly Property MinY() As Double
        Get
            MinY = _MinY
        End Get
    End Property

    Public ReadOnly Property MaxY() As Double
        Get
            MaxY = _MaxY
        End Get
    End Property


    Public Property Visible() As Boolean
        Get
            Visible = _Visible
        End Get
        Set(ByVal Value As Boolean)
            _Visible = Value
        End Set
    End Property

    Public Property IsClosed() As Boolean
        Get
            IsClosed = _IsClosed
        End Get
        Set(ByVal Value As Boolean)
            _IsClosed = Value
        End Set
    End Property

    ''' <summary>
    ''' Number of knots, as opposed to LinesCount, which counts the tessellated points in _Polyline.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Count = _Knots.Count
        End Get
    End Property

    Public ReadOnly Property LinesCount() As Integer
        Get
            LinesCount = _Polyline.Count
        End Get
    End Property


    Public ReadOnly Property Lenght() As Double
        Get
            Lenght = _Lenght
        End Get
    End Property

    Public ReadOnly Property Area() As Double
        Get
            Area = _Area
        End Get
    End Property



    ''' <summary>
    ''' Has no declared return type, so the knot comes back as Object; an out-of-range index gives
    ''' Nothing instead of throwing.
    ''' </summary>
    Public Function Knot(ByVal index As Integer)
        If index > -1 AndAlso index < _Knots.Count Then
            Knot = _Knots.Item(index)
        Else
            Knot = Nothing
        End If
    End Function

    ''' <summary>
    ''' Wraps around through PrevKnot, so index 0 yields the last knot even on an open path.
    ''' </summary>
    Public Function KnotPrev(ByVal index As Integer)
        If index > -1 AndAlso index < _Knots.Count Then
            KnotPrev = _Knots.Item(PrevKnot(index))
        Else
            KnotPrev = Nothing
        End If
    End Function

    ''' <summary>
    ''' Wraps around through NextKnot, so the last index yields knot 0 even on an open path.
    ''' </summary>
    Public Function KnotNext(ByVal index As Integer)

        If index > -1 AndAlso index < _Knots.Count Then
            KnotNext = _Knots.Item(NextKnot(index))
        Else
            KnotNext = Nothing
        End If
    End Function

    ''' <summary>
    ''' An out-of-range index assigns Nothing to an Integer result, which reads as 0 and so cannot
    ''' be told apart from the valid answer 0.
    ''' </summary>
    Public Function KnotNextIndex(ByVal index As Integer) As Integer
        If index > -1 AndAlso index < _Knots.Count Then
            KnotNextIndex = NextKnot(index)
        Else
            KnotNextIndex = Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns a point of the tessellated polyline, not a knot, so the valid index range follows
    ''' LinesCount.
    ''' </summary>
    Public Function PolylineVertex(ByVal index As Integer)
        If index > -1 AndAlso index < _Polyline.Count Then
            PolylineVertex = _Polyline.Vertex(index)
        Else
            PolylineVertex = Nothing
        End If
    End Function

    ''' <summary>
    ''' Chooses which field of the incoming record Change copies to every marked knot; only Type
    ''' triggers a new tessellation.
    ''' </summary>
    Public Enum ChangeTyp
        Prev
        Knot
        ChangeNext
        Color
        Type
        Kenn
        IsEcke
        RadiusType
        Radius
        Neigung
    End Enum

    ''' <summary>
    ''' Chooses how EckeBearbeiten derives the setback distances at a marked corner from the
    ''' incoming record.
    ''' </summary>
    Public Enum EckType
        Radius
        RadiusBisPunkt
        Diagonal
        Laenge
        Laengen
    End Enum

    ''' <summary>
    ''' Where Insert places the new knot: before the first knot, directly after the marked knot, or
    ''' after the last knot.
    ''' </summary>
    Public Enum InsertTyp
        Start
        Middle
        Ende
    End Enum

    Public Property TrimmenNachVorn() As Boolean
        Get
            TrimmenNachVorn = _TrimmenNachVorn
        End Get
        Set(ByVal Value As Boolean)
            _TrimmenNachVorn = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates an empty open path; Visible keeps its default False.
    ''' </summary>
    Public Sub New()
        _Knots = New ArrayList
        _Polyline = New AS_Polyline(True)
        _Area = 0
        _Lenght = 0
        _MinX = 0
        _MaxX = 0
        _MinY = 0
        _MaxY = 0
        _TrimmenNachVorn = False
    End Sub

    ''' <summary>
    ''' Same initial state as the parameterless constructor, with the Visible flag taken from the
    ''' argument.
    ''' </summary>
    Public Sub New(ByVal Visible As Boolean)
        _Knots = New ArrayList
        _Polyline = New AS_Polyline(True)
        _Area = 0
        _Lenght = 0
        _MinX = 0
        _MaxX = 0
        _MinY = 0
        _MaxY = 0
        _TrimmenNachVorn = False
        _Visible = Visible
    End Sub

    ''' <summary>
    ''' Only the knot list and the closed flag are reset; _Polyline, _Lenght, _Area and the bounds
    ''' keep their old values until Add, Close or Createpolyline run again.
    ''' </summary>
    Public Sub Clear()
        _Knots.Clear()
        _IsClosed = False
    End Sub

    ''' <summary>
    ''' Appends a knot and updates the segment ending at it. The first knot resets the path length.
    ''' For later knots the distance to the current last knot is measured; within IdentischToleranz
    ''' the new knot is silently dropped, otherwise the previous knot gets the unit direction and
    ''' length of the new segment and the new knot records the accumulated length. Example: after
    ''' (0,0), adding (3,4) gives the first knot nv (0.6,0.8) and Laenge 5, and the second knot
    ''' CurrentLaenge 5.
    ''' </summary>
    Public Sub Add(ByVal pVertex As AS_BisetKnot, Optional ByVal pUpdateCurrKnot As Boolean = False)
        Dim Laenge As Double
        Dim VertexLast As AS_BisetKnot
        If _Knots.Count = 0 Then
            _Lenght = 0
            pVertex.CurrentLaenge = 0
            _Knots.Add(pVertex)

        Else
            VertexLast = _Knots.Item(_Knots.Count - 1)
            Laenge = Mathe.Distance(VertexLast.X, VertexLast.Y, pVertex.X, pVertex.Y)
            ' Coincident knots are rejected here, so every method that re-adds copied knots also
            ' loses any knot lying on its new predecessor.
            If Laenge > AS_Static.IdentischToleranz Then
                VertexLast.nvX = (pVertex.X - VertexLast.X) / Laenge
                VertexLast.nvY = (pVertex.Y - VertexLast.Y) / Laenge
                VertexLast.Laenge = Laenge
                ' With pUpdateCurrKnot the previous knot takes over the new knot's color, Kenn and
                ' type, so the segment it starts carries those attributes.
                If pUpdateCurrKnot Then
                    VertexLast.Color = pVertex.Color
                    VertexLast.Kenn = pVertex.Kenn
                    VertexLast.Type = pVertex.Type
                End If


                _Lenght = _Lenght + Laenge
                ' The new knot's own nvX, nvY and Laenge are not touched here; they are set only
                ' when another knot follows or Close runs.
                pVertex.CurrentLaenge = _Lenght
                _Knots.Add(pVertex)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Turns the path into a closed one and computes the closing segment and the signed area. It
    ''' needs more than two knots; with fewer only _Area is zeroed and the closed flag keeps its
    ''' value.
    ''' </summary>
    Public Sub Close(ByVal pSetVektoren As Boolean)
        Dim VertexanFang As AS_BisetKnot
        Dim VertexEnde As AS_BisetKnot
        Dim Laenge As Double
        _Area = 0
        Dim Curr As AS_BisetKnot
        Dim Prev As AS_BisetKnot
        Dim i As Integer
        If _Knots.Count > 2 Then
            _IsClosed = True
            VertexanFang = _Knots.Item(0)
            VertexEnde = _Knots.Item(_Knots.Count - 1)
            Laenge = Mathe.Distance(VertexanFang.X, VertexanFang.Y, VertexEnde.X, VertexEnde.Y)
            ' The closing segment starts at the last knot, so that knot receives the direction and
            ' length toward knot 0, and the total length becomes its accumulated length plus this
            ' segment.
            If Laenge > AS_Static.IdentischToleranz Then
                VertexEnde.nvX = (VertexanFang.X - VertexEnde.X) / Laenge
                VertexEnde.nvY = (VertexanFang.Y - VertexEnde.Y) / Laenge
                VertexEnde.Laenge = Laenge
                _Lenght = VertexEnde.CurrentLaenge + Laenge

            Else

                ' When the last knot repeats the first within tolerance it is removed and the new
                ' last knot supplies the closing segment; if that one also coincides with knot 0,
                ' no closing segment data is written.
                _Knots.RemoveAt(_Knots.Count - 1)
                VertexEnde = _Knots.Item(_Knots.Count - 1)
                Laenge = Mathe.Distance(VertexanFang.X, VertexanFang.Y, VertexEnde.X, VertexEnde.Y)
                If Laenge > AS_Static.IdentischToleranz Then
                    VertexEnde.nvX = (VertexanFang.X - VertexEnde.X) / Laenge
                    VertexEnde.nvY = (VertexanFang.Y - VertexEnde.Y) / Laenge
                    VertexEnde.Laenge = Laenge
                    _Lenght = VertexEnde.CurrentLaenge + Laenge

                End If
            End If

            ' Area by the trapezoid rule over every edge including the wrap-around one; the
            ' variable Prev actually holds the next knot. Example: the square
            ' (0,0),(1,0),(1,1),(0,1) gives 0 + 0 + 1 + 0 = 1, so counter-clockwise order is
            ' positive.
            For i = 0 To _Knots.Count - 1

                Curr = _Knots.Item(i)
                ' With pSetVektoren only the first and last knot, the two next to the closing
                ' seam, are flagged for handle recalculation; all others are cleared.
                If pSetVektoren Then
                    If i = 0 OrElse i = _Knots.Count - 1 Then
                        Curr.SetVektoren = True
                    Else
                        Curr.SetVektoren = False
                    End If

                End If
                Prev = _Knots.Item(NextKnot(i))
                _Area += (Curr.X - Prev.X) * (Prev.Y + Curr.Y) / 2

            Next

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the knot list in reverse order. Handles swap roles and the directional types swap
    ''' Prev for Next. Kenn, Color, Neigung and IsMarkiert come from the knot before in the old
    ''' order, because those values belong to the segment a knot starts, and that segment now starts
    ''' at its other end. Example: open A,B,C becomes C with B's values, B with A's, and A with C's,
    ''' since PrevKnot wraps at index 0.
    ''' </summary>
    Public Sub ReversDirection()
        Dim Vertex As AS_BisetKnot
        Dim VertexNew As AS_BisetKnot
        Dim VertexPrev As AS_BisetKnot
        Dim NewType As AS_BisetKnot.AS_BisetKnotType = AS_BisetKnot.AS_BisetKnotType.Knick_Point
        Dim K As ArrayList
        Dim i As Integer
        ' A single knot or an empty list is left as it is.
        If _Knots.Count > 1 Then

            K = New ArrayList

            For i = _Knots.Count - 1 To 0 Step -1
                Vertex = _Knots.Item(i)
                VertexPrev = _Knots.Item(PrevKnot(i))
                NewType = Vertex.Type
                Select Case Vertex.Type
                    Case AS_BisetKnot.AS_BisetKnotType.Knick_Prev
                        NewType = AS_BisetKnot.AS_BisetKnotType.Knick_Next
                    Case AS_BisetKnot.AS_BisetKnotType.Knick_Next
                        NewType = AS_BisetKnot.AS_BisetKnotType.Knick_Prev
                    Case AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                        NewType = AS_BisetKnot.AS_BisetKnotType.Linear_Next
                    Case AS_BisetKnot.AS_BisetKnotType.Linear_Next
                        NewType = AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                End Select

                ' Passing X_Next/Y_Next in the argument positions where SetKnots passes
                ' X_Prev/Y_Prev swaps the two handles; Radius and RadiusType stay with the knot
                ' itself.
                VertexNew = New AS_BisetKnot(Vertex.X, Vertex.Y, Vertex.X_Next, Vertex.Y_Next, Vertex.X_Prev, Vertex.Y_Prev, VertexPrev.Kenn, VertexPrev.Color, Vertex.IsEcke, NewType)

                VertexNew.Radius = Vertex.Radius
                VertexNew.RadiusType = Vertex.RadiusType
                VertexNew.Neigung = VertexPrev.Neigung
                VertexNew.IsMarkiert = VertexPrev.IsMarkiert
                K.Add(VertexNew)
            Next
            ' Re-adding through Add recomputes every direction and length for the new order, and
            ' Close recomputes the area, whose sign flips.
            _Knots.Clear()
            For i = 0 To K.Count - 1
                Vertex = K.Item(i)
                Add(Vertex, False)
            Next

            If _IsClosed Then
                Close(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Index after pI with wrap-around, whether or not the path is closed; callers working on open
    ''' paths limit their loops to avoid the wrap.
    ''' </summary>
    Public Function NextKnot(ByVal pI As Integer) As Integer
        NextKnot = IIf(pI = _Knots.Count - 1, 0, pI + 1)
    End Function

    ''' <summary>
    ''' Overload with an explicit count, for loops that walk a copy while _Knots is cleared and
    ''' refilled.
    ''' </summary>
    Private Function NextKnot(ByVal pKnotsCount As Integer, ByVal pI As Integer) As Integer
        NextKnot = IIf(pI = pKnotsCount - 1, 0, pI + 1)
    End Function

    ''' <summary>
    ''' Index before pI with wrap-around; on an empty list PrevKnot(0) returns -1.
    ''' </summary>
    Public Function PrevKnot(ByVal pI As Integer) As Integer
        PrevKnot = IIf(pI = 0, _Knots.Count - 1, pI - 1)
    End Function


    Private Function PrevKnot(ByVal pKnotsCount As Integer, ByVal pI As Integer) As Integer
        PrevKnot = IIf(pI = 0, pKnotsCount - 1, pI - 1)
    End Function


    ''' <summary>
    ''' Places handles when asked and then tessellates every segment into _Polyline. Phase one runs
    ''' only with pSetVectors and at least two knots: linear knots get tangents from both
    ''' neighbouring segments, and the remaining knots then get handles from their own segments and
    ''' those tangents. pOnlyChangedKnots limits the handle writes to knots with SetVektoren set,
    ''' while tangents are still computed for all. Phase two always rebuilds _Polyline and the
    ''' bounds from the knots' current handles.
    ''' </summary>
    Public Sub Createpolyline(Optional ByVal pSetVectors As Boolean = False, Optional ByVal pOnlyChangedKnots As Boolean = False)
        Dim KnotIndex As Integer
        Dim KnotLastIndex As Integer
        Dim IsSetKnot() As Boolean
        Dim Knot As AS_BisetKnot
        Dim KnotPrev As AS_BisetKnot
        Dim KnotNext As AS_BisetKnot
        Dim VektorX As Double = 0
        Dim VektorY As Double = 0
        Dim VektorNeigungX As Double = 0
        Dim VektorNeigungY As Double = 0
        Dim VektorLaenge As Double
        KnotLastIndex = 0

        _Polyline.Clear()

        If pSetVectors Then

            Select Case _Knots.Count
                Case Is = 0

                Case Is = 1


                Case Else

                    ' IsSetKnot records which knots received handles in the first loop; the second
                    ' loop handles the rest.
                    ReDim IsSetKnot(_Knots.Count - 1)
                    ' On an open path the first and last knots are left out of this loop, because
                    ' each lacks one of the two segments a linear tangent needs.
                    KnotIndex = 1
                    KnotLastIndex = _Knots.Count - 2
                    If _IsClosed Then
                        KnotIndex = 0
                        KnotLastIndex = _Knots.Count - 1
                    Else
                        IsSetKnot(0) = False
                        IsSetKnot(_Knots.Count - 1) = False
                    End If


                    For i As Integer = KnotIndex To KnotLastIndex

                        Knot = _Knots.Item(i)
                        IsSetKnot(i) = False


                        ' Linear: the bisector of the incoming and outgoing directions is passed
                        ' to Mathe.TransformBy with the incoming direction and its perpendicular
                        ' as axes, and the result serves as both the previous and the next
                        ' tangent.
                        Select Case Knot.Type
                            Case AS_BisetKnot.AS_BisetKnotType.Linear
                                IsSetKnot(i) = True

                                KnotPrev = _Knots.Item(PrevKnot(i))
                                KnotNext = _Knots.Item(NextKnot(i))
                                Mathe.GetWinkelHalbierendenVector2d(KnotPrev.nvX, KnotPrev.nvY, Knot.nvX, Knot.nvY, _
                                                              VektorNeigungX, VektorNeigungY)

                                VektorX = Mathe.TransformBy(0, 0, KnotPrev.nvX, KnotPrev.nvY, VektorNeigungX, VektorNeigungY)
                                VektorY = Mathe.TransformBy(0, 0, KnotPrev.nvY, -KnotPrev.nvX, VektorNeigungX, VektorNeigungY)
                                Knot.nvX_Prev = VektorX
                                Knot.nvY_Prev = VektorY
                                Knot.nvX_Next = VektorX
                                Knot.nvY_Next = VektorY


                                ' Handle lengths are a quarter of the adjoining segment. The
                                ' previous handle is mapped back with the reversed incoming
                                ' direction and its left normal, the next handle with the outgoing
                                ' direction and its left normal. Example: an incoming segment of 8
                                ' puts the previous handle 2 units from the knot.
                                If Knot.SetVektoren Or Not pOnlyChangedKnots Then
                                    VektorX = Knot.nvX_Prev * (1 / 4) * KnotPrev.Laenge
                                    VektorY = Knot.nvY_Prev * (1 / 4) * KnotPrev.Laenge
                                    Knot.X_Prev = Knot.X + VektorX * -KnotPrev.nvX + VektorY * -KnotPrev.nvY
                                    Knot.Y_Prev = Knot.Y + VektorX * -KnotPrev.nvY + VektorY * KnotPrev.nvX

                                    VektorX = Knot.nvX_Next * (1 / 4) * Knot.Laenge
                                    VektorY = Knot.nvY_Next * (1 / 4) * Knot.Laenge
                                    Knot.X_Next = Knot.X + VektorX * Knot.nvX + VektorY * -Knot.nvY
                                    Knot.Y_Next = Knot.Y + VektorX * Knot.nvY + VektorY * Knot.nvX

                                End If
                            ' Linear_Prev keeps the previous tangent at (1,0) in the incoming
                            ' frame, so that handle lies on the incoming segment itself, and turns
                            ' the next tangent toward the outgoing direction.
                            Case AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                                IsSetKnot(i) = True

                                KnotPrev = _Knots.Item(PrevKnot(i))
                                KnotNext = _Knots.Item(NextKnot(i))

                                VektorX = Mathe.TransformBy(0, 0, KnotPrev.nvX, KnotPrev.nvY, Knot.nvX, Knot.nvY)
                                VektorY = Mathe.TransformBy(0, 0, KnotPrev.nvY, -KnotPrev.nvX, Knot.nvX, Knot.nvY)

                                Knot.nvX_Prev = 1
                                Knot.nvY_Prev = 0

                                Knot.nvX_Next = VektorX
                                Knot.nvY_Next = VektorY

                                If Knot.SetVektoren Or Not pOnlyChangedKnots Then
                                    VektorX = Knot.nvX_Prev * (1 / 4) * KnotPrev.Laenge
                                    VektorY = Knot.nvY_Prev * (1 / 4) * KnotPrev.Laenge
                                    Knot.X_Prev = Knot.X + VektorX * -KnotPrev.nvX + VektorY * -KnotPrev.nvY
                                    Knot.Y_Prev = Knot.Y + VektorX * -KnotPrev.nvY + VektorY * KnotPrev.nvX

                                    VektorX = Knot.nvX_Next * (1 / 4) * Knot.Laenge
                                    VektorY = Knot.nvY_Next * (1 / 4) * Knot.Laenge
                                    Knot.X_Next = Knot.X + VektorX * Knot.nvX + VektorY * -Knot.nvY
                                    Knot.Y_Next = Knot.Y + VektorX * Knot.nvY + VektorY * Knot.nvX

                                End If
                            ' Linear_Next mirrors this: the next tangent is (1,0), putting that
                            ' handle on the outgoing segment, and the previous tangent follows the
                            ' outgoing direction expressed in the incoming frame.
                            Case AS_BisetKnot.AS_BisetKnotType.Linear_Next
                                IsSetKnot(i) = True

                                KnotPrev = _Knots.Item(PrevKnot(i))
                                KnotNext = _Knots.Item(NextKnot(i))

                                VektorX = Mathe.TransformBy(0, 0, KnotPrev.nvX, KnotPrev.nvY, Knot.nvX, Knot.nvY)
                                VektorY = Mathe.TransformBy(0, 0, KnotPrev.nvY, -KnotPrev.nvX, Knot.nvX, Knot.nvY)
                                Knot.nvX_Prev = VektorX
                                Knot.nvY_Prev = VektorY
                                Knot.nvX_Next = 1
                                Knot.nvY_Next = 0

                                If Knot.SetVektoren Or Not pOnlyChangedKnots Then

                                    VektorX = Knot.nvX_Prev * (1 / 4) * KnotPrev.Laenge
                                    VektorY = Knot.nvY_Prev * (1 / 4) * KnotPrev.Laenge
                                    Knot.X_Prev = Knot.X + VektorX * -KnotPrev.nvX + VektorY * -KnotPrev.nvY
                                    Knot.Y_Prev = Knot.Y + VektorX * -KnotPrev.nvY + VektorY * KnotPrev.nvX

                                    VektorX = Knot.nvX_Next * (1 / 4) * Knot.Laenge
                                    VektorY = Knot.nvY_Next * (1 / 4) * Knot.Laenge
                                    Knot.X_Next = Knot.X + VektorX * Knot.nvX + VektorY * -Knot.nvY
                                    Knot.Y_Next = Knot.Y + VektorX * Knot.nvY + VektorY * Knot.nvX

                                End If
                            ' Knick types get zero tangents; their handles are placed in the
                            ' second loop.
                            Case Else
                                Knot.nvX_Prev = 0
                                Knot.nvY_Prev = 0
                                Knot.nvX_Next = 0
                                Knot.nvY_Next = 0
                        End Select

                    Next

                    ' Second loop: every knot not treated above gets handles from its own
                    ' segments, if it is flagged or all knots are being set.
                    For i As Integer = 0 To _Knots.Count - 1
                        Knot = _Knots.Item(i)
                        If IsSetKnot(i) = False AndAlso (Knot.SetVektoren Or Not pOnlyChangedKnots) Then
                            ' The next handle collapses onto the knot at the open path's end and
                            ' for Knick_Point and Knick_Prev, so Knick_Next and Knick_Both keep a
                            ' next handle.
                            If (Not _IsClosed And i = _Knots.Count - 1) Or Knot.Type = AS_BisetKnot.AS_BisetKnotType.Knick_Point Or Knot.Type = AS_BisetKnot.AS_BisetKnotType.Knick_Prev Then
                                Knot.X_Next = Knot.X
                                Knot.Y_Next = Knot.Y
                            Else
                                KnotNext = _Knots.Item(NextKnot(i))
                                ' If the following knot is linear its stored previous tangent
                                ' shapes this handle too, so the curve runs into that knot along
                                ' its tangent. On an open path the following knot must not be the
                                ' last one, since the first loop never set that knot's tangent.
                                If KnotNext.Islinear And (_IsClosed Or i < _Knots.Count - 2) Then
                                    VektorX = KnotNext.nvX_Prev * (1 / 4) * Knot.Laenge
                                    VektorY = KnotNext.nvY_Prev * (1 / 4) * Knot.Laenge
                                    Knot.X_Next = Knot.X + VektorX * Knot.nvX + VektorY * -Knot.nvY
                                    Knot.Y_Next = Knot.Y + VektorX * Knot.nvY + VektorY * Knot.nvX
                                Else
                                    ' Otherwise the handle lies a quarter of the segment along it.
                                    ' Example: a 12-long segment puts the next handle 3 units from
                                    ' the knot toward the following one.
                                    VektorLaenge = (1 / 4) * Knot.Laenge
                                    Knot.X_Next = Knot.X + VektorLaenge * Knot.nvX
                                    Knot.Y_Next = Knot.Y + VektorLaenge * Knot.nvY
                                End If

                            End If
                            ' Mirror rule for the previous handle: collapsed at the open start and
                            ' for Knick_Point and Knick_Next, shaped by a linear predecessor's
                            ' next tangent when that predecessor was processed (closed path, or
                            ' index above 1), otherwise a quarter of the incoming segment back
                            ' along it.
                            If (Not _IsClosed And i = 0) Or Knot.Type = AS_BisetKnot.AS_BisetKnotType.Knick_Point Or Knot.Type = AS_BisetKnot.AS_BisetKnotType.Knick_Next Then
                                Knot.X_Prev = Knot.X
                                Knot.Y_Prev = Knot.Y
                            Else
                                KnotPrev = _Knots.Item(PrevKnot(i))
                                If KnotPrev.Islinear And (_IsClosed Or i > 1) Then
                                    VektorX = KnotPrev.nvX_Next * (1 / 4) * KnotPrev.Laenge
                                    VektorY = KnotPrev.nvY_Next * (1 / 4) * KnotPrev.Laenge
                                    Knot.X_Prev = Knot.X + VektorX * -KnotPrev.nvX + VektorY * -KnotPrev.nvY
                                    Knot.Y_Prev = Knot.Y + VektorX * -KnotPrev.nvY + VektorY * KnotPrev.nvX

                                Else
                                    VektorLaenge = (1 / 4) * KnotPrev.Laenge
                                    Knot.X_Prev = Knot.X + VektorLaenge * -KnotPrev.nvX
                                    Knot.Y_Prev = Knot.Y + VektorLaenge * -KnotPrev.nvY

                                End If

                            End If

                        End If
                    Next

            End Select
        End If
        ' Tessellation: the bounds restart from zero and are then seeded by the first output
        ' point.
        _MinX = 0
        _MaxX = 0
        _MinY = 0
        _MaxY = 0
        System.Diagnostics.Debug.Print("   ")
        KnotLastIndex = 0
        ' Last segment index is Count-2 on an open path and Count-1 on a closed one, so the
        ' wrap-around segment is included. With fewer than two knots on an open path the loop does
        ' not run and _Polyline stays empty.
        KnotIndex = _Knots.Count - 2
        If _IsClosed Then
            KnotIndex = _Knots.Count - 1
        End If
        Dim j As Integer
        For i As Integer = 0 To KnotIndex
            Knot = _Knots.Item(i)
            ' IsGeradeLinie is set for each segment and cleared when AS_Bezierlinie returns more
            ' than two points; GetStirnseiten uses it to tell straight segments from curved ones.
            Knot.IsGeradeLinie = True
            KnotNext = _Knots.Item(NextKnot(i))
            Dim s As AS_Vertex2d


            ' The cubic segment runs from this knot through its next handle and the following
            ' knot's previous handle to the following knot.
            Dim X_1 As Double = Knot.X
            Dim Y_1 As Double = Knot.Y
            Dim X_2 As Double = Knot.X_Next
            Dim Y_2 As Double = Knot.Y_Next

            Dim X_3 As Double = KnotNext.X_Prev
            Dim Y_3 As Double = KnotNext.Y_Prev
            Dim X_4 As Double = KnotNext.X
            Dim Y_4 As Double = KnotNext.Y

            Dim Minlength As Double = 0
            Dim Kruemmung As Double = 0
            Dim MmaxHoehe As Double = 0
            Dim MmaxBreite As Double = 0

            Dim Polylinie As ArrayList = AS_Bezierlinie.GetPolyline(X_1, Y_1, X_2, Y_2, X_3, Y_3, X_4, Y_4, True)
            If Polylinie.Count > 2 Then
                Knot.IsGeradeLinie = False
            End If
            ' The last point of each segment equals the first point of the next one and is
            ' skipped, except on the final segment of an open path. On a closed path the final
            ' segment's end equals point 0 and is dropped as well, since _Polyline.Close closes
            ' the ring. Example: three knots with five points per segment give 4 + 5 = 9 points
            ' open, or 4 + 4 + 4 = 12 points closed.
            If i = KnotIndex Then
                KnotLastIndex = 0
                If _IsClosed Then
                    KnotLastIndex = 1
                End If
            Else
                KnotLastIndex = 1
            End If
            For j = 0 To Polylinie.Count - 1 - KnotLastIndex
                s = Polylinie.Item(j)

                ' The first stored point seeds all four bounds; later points only widen them.
                If _Polyline.Count = 0 Then
                    _MinX = s.X
                    _MinY = s.Y
                    _MaxX = s.X
                    _MaxY = s.Y
                Else
                    _MinX = Min(s.X, _MinX)
                    _MinY = Min(s.Y, _MinY)
                    _MaxX = Max(s.X, _MaxX)
                    _MaxY = Max(s.Y, _MaxY)
                End If
                Dim Pts As New AS_Vertex2d(s.X, s.Y)
                ' Each tessellated point takes the color of the knot that starts its segment.
                Pts.Color = Knot.Color
                _Polyline.Add(Pts)
            Next
        Next

        ' Only closed paths close the tessellated ring; open paths keep their explicit last point.
        If _IsClosed Then
            _Polyline.Close()
        End If

    End Sub


    ''' <summary>
    ''' Flattens one segment, from pKnotIndex to the following knot, into a fresh polyline returned
    ''' through pPolylinie. Valid indexes are 0 to Count-2 on an open path and 0 to Count-1 on a
    ''' closed one. pPolylinie is replaced even when the result is False, which happens for a bad
    ''' index or fewer than two points.
    ''' </summary>
    Public Function GetRundung(ByVal pKnotIndex As Integer, ByRef pPolylinie As AS_Polyline) As Boolean

        pPolylinie = New AS_Polyline
        Dim CountLocal As Integer = _Knots.Count - 1
        ' Declared As Object, so the member accesses below are late bound, which Option Strict Off
        ' allows.
        Dim KnotCurr As Object
        Dim KnotNext As Object
        Dim X_1, X_2, X_3, X_4, Y_1, Y_2, Y_3, Y_4, Kruemmung, MmaxHoehe, MmaxBreite As Double
        Dim s As AS_Vertex2d
        Dim i As Integer
        If _IsClosed Then
            CountLocal = _Knots.Count
        End If
        If _Knots.Count > 1 AndAlso pKnotIndex > -1 AndAlso pKnotIndex < CountLocal Then


            KnotCurr = _Knots.Item(pKnotIndex)
            KnotNext = _Knots.Item(NextKnot(pKnotIndex))
            X_1 = KnotCurr.X
            Y_1 = KnotCurr.Y
            X_2 = KnotCurr.X_Next
            Y_2 = KnotCurr.Y_Next

            X_3 = KnotNext.X_Prev
            Y_3 = KnotNext.Y_Prev
            X_4 = KnotNext.X
            Y_4 = KnotNext.Y

            Dim Polylinie As ArrayList = AS_Bezierlinie.GetPolyline(X_1, Y_1, X_2, Y_2, X_3, Y_3, X_4, Y_4, True)

            For i = 0 To Polylinie.Count - 1
                s = Polylinie.Item(i)
                Dim Pts As New AS_Vertex2d(s.X, s.Y)

                pPolylinie.Add(Pts)

            Next

            If pPolylinie.Count > 1 Then
                Return True
            End If
        End If
        Return False
    End Function



    ''' <summary>
    ''' Copies the tessellated points into an export array sized here. A closed polyline gets point
    ''' 0 repeated at the end, so a ring of 12 points yields 13 entries; fewer than two points
    ''' returns False and leaves the array alone.
    ''' </summary>
    Public Function Getlines(ByRef pVertexes As AS_Panel.AS_ExportBisetVertex()) As Boolean
        If _Polyline.Count < 2 Then
            Getlines = False
            Exit Function
        End If
        Dim LinesLength As Integer

        LinesLength = _Polyline.Count
        If _Polyline.IsClosed Then
            LinesLength = LinesLength + 1

        End If
        ReDim pVertexes(LinesLength - 1)
        Dim Knot As AS_Vertex2d
        Dim KnotIndex As Integer = -1
        Dim Startpoint As Boolean = False
        For i = 0 To LinesLength - 1
            If i = _Polyline.Count Then
                Knot = _Polyline.Vertex(0)
            Else
                Knot = _Polyline.Vertex(i)
            End If


            KnotIndex = KnotIndex + 1
            pVertexes(KnotIndex).X = Knot.X
            pVertexes(KnotIndex).Y = Knot.Y
            pVertexes(KnotIndex).Kenn = Knot.Kenn
            pVertexes(KnotIndex).Color = Knot.Color

        Next

        Getlines = True
    End Function

    ''' <summary>
    ''' Replaces the path with records from an export array. The array's upper bound must be at
    ''' least pCount, which matches GetKnots allocating Count+1 slots. Each record passes through
    ''' Add, so coincident knots are dropped. A closed path is turned counter-clockwise when its
    ''' area is negative, and the path is tessellated with the stored handles rather than
    ''' recalculated ones.
    ''' </summary>
    Public Function SetKnots(ByRef pKnots As AS_Panel.AS_ExportBisetKnot(), ByVal pCount As Integer, ByVal pIsClosed As Boolean) As Boolean


        If UBound(pKnots) < pCount Then
            SetKnots = False
            Exit Function
        End If

        _Knots.Clear()
        _IsClosed = False

        Dim Knot As AS_BisetKnot
        ' Declared outside the loop, so a record with an unknown TypNr takes the type of the
        ' previous record, or Knick_Next for the first.
        Dim TypeKnot As AS_BisetKnot.AS_BisetKnotType = AS_BisetKnot.AS_BisetKnotType.Knick_Next

        Dim KnotIndex As Integer = -1
        For i = 0 To pCount - 1
            KnotIndex = KnotIndex + 1
            Select Case pKnots(KnotIndex).TypNr
                Case 0
                    TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Point
                Case 1
                    TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Prev
                Case 2
                    TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Next
                Case 3
                    TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Both
                Case 4
                    TypeKnot = AS_BisetKnot.AS_BisetKnotType.Linear
                Case 5
                    TypeKnot = AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                Case 6
                    TypeKnot = AS_BisetKnot.AS_BisetKnotType.Linear_Next
            End Select
            Knot = New AS_BisetKnot(pKnots(KnotIndex).X, pKnots(KnotIndex).Y, pKnots(KnotIndex).X_Prev, pKnots(KnotIndex).Y_Prev, pKnots(KnotIndex).X_Next, pKnots(KnotIndex).Y_Next, pKnots(KnotIndex).Kenn, pKnots(KnotIndex).Color, pKnots(KnotIndex).IsEcke, TypeKnot)
            Knot.IsMarkiert = pKnots(KnotIndex).IsMarkiert

            ' Declared with an initializer inside the loop, so an unknown radius code falls back
            ' to Point for every record.
            Dim RadiusTyp As AS_BisetKnot.AS_BisetKnotRadiusType = AS_BisetKnot.AS_BisetKnotRadiusType.Point
            Select Case pKnots(KnotIndex).RadiusTyp
                Case 0
                    RadiusTyp = AS_BisetKnot.AS_BisetKnotRadiusType.Point
                Case 1
                    RadiusTyp = AS_BisetKnot.AS_BisetKnotRadiusType.Radius
                Case 2
                    RadiusTyp = AS_BisetKnot.AS_BisetKnotRadiusType.Eckbrechen
            End Select
            Knot.RadiusType = RadiusTyp

            Knot.Radius = pKnots(KnotIndex).Radius
            Knot.Neigung = pKnots(KnotIndex).Neigung
            Add(Knot, False)
        Next
        If pIsClosed Then
            Close(False)
            ' ReversDirection makes the area positive; it also swaps the handle roles and the
            ' directional types.
            If _Area < 0 Then
                ReversDirection()
            End If
        End If
        Createpolyline(False, False)
        SetKnots = True
    End Function


    ''' <summary>
    ''' Returns True for a valid index; otherwise the function ends without assignment and returns
    ''' False.
    ''' </summary>
    Public Function SetKnotNeigung(ByVal pIndex As Integer, ByVal pNeigung As Double) As Boolean

        If pIndex > -1 AndAlso pIndex < _Knots.Count Then
            Dim Knot As AS_BisetKnot
            Knot = _Knots.Item(pIndex)
            Knot.Neigung = pNeigung
            Return True
        End If

    End Function


    ''' <summary>
    ''' Exports the knots into the export coordinate system. The panel's current system is
    ''' transformed into the one built from the surface angle and pNeigung, and the dot product of
    ''' its Z axis with the export Z axis serves as a parallel test: below 0.1, for example 0 for
    ''' perpendicular axes or a negative value for opposite ones, nothing is written and False is
    ''' returned.
    ''' </summary>
    Public Function GetKnots(ByRef pKnots As AS_Panel.AS_ExportBisetKnot(), ByRef pLineIndex As Integer, ByVal currCoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal exportCoordinaten As AS_CoordinatenSystem, ByVal pSurfaceAngleVektor As AS_Vector2d, ByVal pNeigung As Double) As Boolean
        If _Polyline.Count < 2 Then
            GetKnots = False
            Exit Function
        End If
        Dim CoordinatenSystemNachher As AS_CoordinatenSystem = New AS_CoordinatenSystem(pSurfaceAngleVektor, pNeigung)
        Dim CoordinatenSystemCurrAktuel As New AS_CoordinatenSystem(currCoordinaten)
        Dim CoordinatenSystemCurr As AS_CoordinatenSystem = CoordinatenSystemCurrAktuel.TransformTo(CoordinatenSystemNachher)
        Dim isParallel As Double = CoordinatenSystemCurr.VektorZ.X * exportCoordinaten.VektorZ.X + CoordinatenSystemCurr.VektorZ.Y * exportCoordinaten.VektorZ.Y + CoordinatenSystemCurr.VektorZ.Z * exportCoordinaten.VektorZ.Z

        If isParallel < 0.1 Then
            Return False
        End If
        ' Type 2 in GetBizierKnots maps each point through the current system into 3D and projects
        ' it onto the export axes.
        GetBizierKnots(pKnots, pLineIndex, CoordinatenSystemCurr, exportCoordinaten, 2)
        Return True
    End Function


    ''' <summary>
    ''' Writes local coordinates into a caller-sized array starting after pLineIndex, which comes
    ''' back as the index of the last slot written.
    ''' </summary>
    Public Function GetKnots(ByRef pKnots As AS_Panel.AS_ExportBisetKnot(), ByRef pLineIndex As Integer) As Boolean
        If _Polyline.Count < 2 Then
            GetKnots = False
            Exit Function
        End If
        GetBizierKnots(pKnots, pLineIndex, Nothing, Nothing, 0)

        Return True
    End Function
    Public Function GetKnots(ByRef pKnots As AS_Panel.AS_ExportBisetKnot()) As Boolean
        If _Polyline.Count < 2 Then
            GetKnots = False
            Exit Function
        End If
        ' Allocates Count+1 slots (upper bound Count); the last slot keeps default values, which
        ' satisfies the bound check in SetKnots.
        ReDim pKnots(_Knots.Count)
        Dim currIndex As Integer = -1
        GetBizierKnots(pKnots, currIndex, Nothing, Nothing, 0)

        Return True
    End Function


    ''' <summary>
    ''' Writes one record per knot, incrementing pLineIndex before each write, so callers pass the
    ''' last used index, or -1 for an empty array. pType 0 copies local coordinates, 1 maps them
    ''' into currCoordinaten's plane using only X and Y components, and 2 maps them into 3D through
    ''' currCoordinaten and then takes the dot products of their offset from the export origin with
    ''' the export X and Y axes. The type codes match SetKnots and Insert.
    ''' </summary>
    Public Sub GetBizierKnots(ByRef pKnots As AS_Panel.AS_ExportBisetKnot(), ByRef pLineIndex As Integer, ByVal currCoordinaten As AS_CoordinatenSystem, ByVal exportCoordinaten As AS_CoordinatenSystem, ByVal pType As Integer)
        Dim Knot As AS_BisetKnot

        Dim X As Double = 0
        Dim Y As Double = 0
        Dim Z As Double = 0
        For i = 0 To _Knots.Count - 1
            Knot = _Knots.Item(i)
            pLineIndex = pLineIndex + 1
            Select Case pType
                Case 0
                    pKnots(pLineIndex).X = Knot.X
                    pKnots(pLineIndex).Y = Knot.Y
                    pKnots(pLineIndex).X_Prev = Knot.X_Prev
                    pKnots(pLineIndex).Y_Prev = Knot.Y_Prev
                    pKnots(pLineIndex).X_Next = Knot.X_Next
                    pKnots(pLineIndex).Y_Next = Knot.Y_Next
                Case 1
                    pKnots(pLineIndex).X = currCoordinaten.Origin.X + Knot.X * currCoordinaten.VektorX.X + Knot.Y * currCoordinaten.VektorY.X
                    pKnots(pLineIndex).Y = currCoordinaten.Origin.Y + Knot.X * currCoordinaten.VektorX.Y + Knot.Y * currCoordinaten.VektorY.Y
                    pKnots(pLineIndex).X_Prev = currCoordinaten.Origin.X + Knot.X_Prev * currCoordinaten.VektorX.X + Knot.Y_Prev * currCoordinaten.VektorY.X
                    pKnots(pLineIndex).Y_Prev = currCoordinaten.Origin.Y + Knot.X_Prev * currCoordinaten.VektorX.Y + Knot.Y_Prev * currCoordinaten.VektorY.Y
                    pKnots(pLineIndex).X_Next = currCoordinaten.Origin.X + Knot.X_Next * currCoordinaten.VektorX.X + Knot.Y_Next * currCoordinaten.VektorY.X
                    pKnots(pLineIndex).Y_Next = currCoordinaten.Origin.Y + Knot.X_Next * currCoordinaten.VektorX.Y + Knot.Y_Next * currCoordinaten.VektorY.Y
                ' Example for type 2: when both systems are the same orthonormal frame, the offset
                ' from the origin is Knot.X along X and Knot.Y along Y, so the exported
                ' coordinates equal the local ones.
                Case 2
                    X = currCoordinaten.Origin.X + Knot.X * currCoordinaten.VektorX.X + Knot.Y * currCoordinaten.VektorY.X
                    Y = currCoordinaten.Origin.Y + Knot.X * currCoordinaten.VektorX.Y + Knot.Y * currCoordinaten.VektorY.Y
                    Z = currCoordinaten.Origin.Z + Knot.X * currCoordinaten.VektorX.Z + Knot.Y * currCoordinaten.VektorY.Z
                    pKnots(pLineIndex).X = (X - exportCoordinaten.Origin.X) * exportCoordinaten.VektorX.X + (Y - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorX.Y + (Z - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorX.Z
                    pKnots(pLineIndex).Y = (X - exportCoordinaten.Origin.X) * exportCoordinaten.VektorY.X + (Y - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorY.Y + (Z - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorY.Z

                    X = currCoordinaten.Origin.X + Knot.X_Prev * currCoordinaten.VektorX.X + Knot.Y_Prev * currCoordinaten.VektorY.X
                    Y = currCoordinaten.Origin.Y + Knot.X_Prev * currCoordinaten.VektorX.Y + Knot.Y_Prev * currCoordinaten.VektorY.Y
                    Z = currCoordinaten.Origin.Z + Knot.X_Prev * currCoordinaten.VektorX.Z + Knot.Y_Prev * currCoordinaten.VektorY.Z
                    pKnots(pLineIndex).X_Prev = (X - exportCoordinaten.Origin.X) * exportCoordinaten.VektorX.X + (Y - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorX.Y + (Z - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorX.Z
                    pKnots(pLineIndex).Y_Prev = (X - exportCoordinaten.Origin.X) * exportCoordinaten.VektorY.X + (Y - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorY.Y + (Z - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorY.Z

                    X = currCoordinaten.Origin.X + Knot.X_Next * currCoordinaten.VektorX.X + Knot.Y_Next * currCoordinaten.VektorY.X
                    Y = currCoordinaten.Origin.Y + Knot.X_Next * currCoordinaten.VektorX.Y + Knot.Y_Next * currCoordinaten.VektorY.Y
                    Z = currCoordinaten.Origin.Z + Knot.X_Next * currCoordinaten.VektorX.Z + Knot.Y_Next * currCoordinaten.VektorY.Z
                    pKnots(pLineIndex).X_Next = (X - exportCoordinaten.Origin.X) * exportCoordinaten.VektorX.X + (Y - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorX.Y + (Z - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorX.Z
                    pKnots(pLineIndex).Y_Next = (X - exportCoordinaten.Origin.X) * exportCoordinaten.VektorY.X + (Y - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorY.Y + (Z - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorY.Z

            End Select
            pKnots(pLineIndex).Kenn = Knot.Kenn
            pKnots(pLineIndex).Color = Knot.Color
            ' A knot type outside the seven listed ones leaves TypNr at whatever the record
            ' already held.
            Select Case Knot.Type
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Point
                    pKnots(pLineIndex).TypNr = 0
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Prev
                    pKnots(pLineIndex).TypNr = 1
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Next
                    pKnots(pLineIndex).TypNr = 2
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Both
                    pKnots(pLineIndex).TypNr = 3
                Case AS_BisetKnot.AS_BisetKnotType.Linear
                    pKnots(pLineIndex).TypNr = 4
                Case AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                    pKnots(pLineIndex).TypNr = 5
                Case AS_BisetKnot.AS_BisetKnotType.Linear_Next
                    pKnots(pLineIndex).TypNr = 6
            End Select
            pKnots(pLineIndex).IsEcke = Knot.IsEcke
            pKnots(pLineIndex).IsMarkiert = Knot.IsMarkiert
            Dim i1 As Integer = 0
            Select Case Knot.RadiusType
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Point
                    i1 = 0
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Radius
                    i1 = 1
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Eckbrechen
                    i1 = 2
            End Select
            pKnots(pLineIndex).RadiusTyp = i1
            pKnots(pLineIndex).Radius = Knot.Radius
            pKnots(pLineIndex).Neigung = Knot.Neigung
        Next

    End Sub

    ''' <summary>
    ''' Removes every marked knot. With pSetVektoren, neighbours of marked knots are flagged first
    ''' so Createpolyline recomputes their handles; a linear neighbour also flags the knot beyond it
    ''' when that knot ends the path or is not linear, because a linear tangent depends on both of
    ''' its segments. The list is then rebuilt through Add and the closed flag is dropped below
    ''' three knots. Without pSetVektoren the tessellation is not refreshed here.
    ''' </summary>
    Public Function DeleteMarkierte(ByVal pSetVektoren As Boolean) As Boolean
        Dim Knot As AS_BisetKnot
        Dim KnotNext As AS_BisetKnot
        Dim KnotPrev As AS_BisetKnot

        Dim KnotKopie As New ArrayList
        Dim Intaktuell As Integer

        ' SetVektoren flags left by earlier calls are not cleared first, so they also take part in
        ' the handle collapse below.
        If pSetVektoren Then
            For Intaktuell = 0 To _Knots.Count - 1
                Knot = _Knots.Item(Intaktuell)
                If Intaktuell > 0 Then
                    KnotPrev = _Knots.Item(Intaktuell - 1)
                    If KnotPrev.IsMarkiert Then
                        Knot.SetVektoren = True
                        If Knot.Islinear And Intaktuell < _Knots.Count - 1 Then
                            KnotNext = _Knots.Item(Intaktuell + 1)
                            If Intaktuell = _Knots.Count - 2 Or Not KnotNext.Islinear Then
                                KnotNext.SetVektoren = True
                            End If
                        End If
                    End If
                End If
                If Intaktuell < _Knots.Count - 1 Then

                    KnotNext = _Knots.Item(Intaktuell + 1)
                    If KnotNext.IsMarkiert Then
                        Knot.SetVektoren = True

                        If Knot.Islinear And Intaktuell > 0 Then
                            KnotPrev = _Knots.Item(Intaktuell - 1)
                            If Intaktuell = 1 Or Not KnotPrev.Islinear Then
                                KnotPrev.SetVektoren = True
                            End If
                        End If
                    End If

                End If

            Next
        End If

        For Intaktuell = 0 To _Knots.Count - 1
            Knot = _Knots.Item(Intaktuell)
            KnotKopie.Add(Knot)
        Next
        _Knots.Clear()
        For Intaktuell = 0 To KnotKopie.Count - 1
            Knot = KnotKopie.Item(Intaktuell)
            If Not Knot.IsMarkiert Then
                ' Flagged knots get their handles collapsed onto the knot, so the following
                ' Createpolyline starts from a plain point.
                If Knot.SetVektoren Then
                    Knot.X_Prev = Knot.X
                    Knot.Y_Prev = Knot.Y
                    Knot.X_Next = Knot.X
                    Knot.Y_Next = Knot.Y
                End If
                ' Re-adding through Add recomputes directions and lengths; a knot that now
                ' coincides with its new predecessor is dropped.
                Add(Knot, False)
            Else

            End If
        Next
        If _IsClosed AndAlso _Knots.Count < 3 Then
            _IsClosed = False
        ElseIf _IsClosed Then
            Close(False)
        End If
        If pSetVektoren Then
            Createpolyline(True, True)
        End If
        DeleteMarkierte = True
    End Function

    ''' <summary>
    ''' Adds a knot built from pData's position, color and mapped type at the place given by
    ''' pInsertType. All SetVektoren flags are cleared and the new knot is flagged together with its
    ''' neighbour, so Createpolyline(True, True) recomputes only the handles near the insertion. Add
    ''' still rejects a new knot that coincides with the knot before it.
    ''' </summary>
    Public Function Insert(ByRef pData As AS_Panel.AS_ExportBisetKnot, ByVal pInsertType As AS_BisetPolyline.InsertTyp, ByVal pSetVektoren As Boolean) As Boolean

        Dim Knot As AS_BisetKnot
        Dim KnotNeu As AS_BisetKnot
        Dim KnotNext As AS_BisetKnot
        Dim KnotPrev As AS_BisetKnot

        Dim KnotKopie As New ArrayList
        Dim Intaktuell As Integer
        Dim TypeKnot As AS_BisetKnot.AS_BisetKnotType = AS_BisetKnot.AS_BisetKnotType.Knick_Point

        ' Same 0 to 6 code mapping as SetKnots; an unknown code gives Knick_Point.
        Select Case pData.TypNr
            Case 0
                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Point
            Case 1
                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Prev
            Case 2
                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Next
            Case 3
                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Both
            Case 4
                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Linear
            Case 5
                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Linear_Prev
            Case 6
                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Linear_Next
        End Select
        KnotNeu = New AS_BisetKnot(pData.X, pData.Y, 1, pData.Color, TypeKnot)
        KnotNeu.SetVektoren = True

        For Intaktuell = 0 To _Knots.Count - 1
            Knot = _Knots.Item(Intaktuell)
            Knot.SetVektoren = False
            KnotKopie.Add(Knot)
        Next

        _Knots.Clear()
        If pInsertType = InsertTyp.Start Then
            Add(KnotNeu, False)
        End If
        For Intaktuell = 0 To KnotKopie.Count - 1
            Knot = KnotKopie.Item(Intaktuell)
            ' Insertion at the start: the former first knot takes the new type and is flagged for
            ' new handles.
            If Intaktuell = 0 AndAlso pInsertType = InsertTyp.Start Then
                Knot.SetVektoren = True
                Knot.Type = TypeKnot
                If _Knots.Count > 1 AndAlso Knot.Islinear Then
                    KnotNext = _Knots.Item(Intaktuell + 1)
                    If Not (KnotNext.Islinear AndAlso _Knots.Count <> 2) Then
                        KnotNext.SetVektoren = True
                    End If
                End If
            End If
            Add(Knot, False)
            ' Middle insertion places the new knot directly after the marked knot.
            If Knot.IsMarkiert And pInsertType = InsertTyp.Middle Then
                Add(KnotNeu, False)
            End If

        Next
        ' Insertion at the end: the former last knot takes the new type and is flagged; if it is
        ' linear, the knot before it is flagged too unless that one is linear and more than two
        ' knots exist.
        If pInsertType = InsertTyp.Ende Then
            If _Knots.Count > 0 Then
                KnotPrev = _Knots.Item(_Knots.Count - 1)


                KnotPrev.SetVektoren = True
                KnotPrev.Type = TypeKnot
                If _Knots.Count > 1 AndAlso KnotPrev.Islinear Then
                    KnotNext = _Knots.Item(_Knots.Count - 2)

                    If Not (KnotNext.Islinear AndAlso _Knots.Count <> 2) Then
                        KnotNext.SetVektoren = True
                    End If
                End If
            End If
            Add(KnotNeu, False)

        End If
        ' On a closed path Close recomputes the closing segment, which now starts at the new last
        ' knot.
        If _IsClosed Then
            Close(False)
        End If
        If pSetVektoren Then
            Createpolyline(True, True)
        End If

        Insert = True
    End Function


    ''' <summary>
    ''' Applies one field of pData to every marked knot, selected by pChangeType. Knots are edited
    ''' in place, so the segment directions and lengths stored by Add stay as they were until the
    ''' list is rebuilt, and only a type change re-tessellates. SetVektoren is cleared on every
    ''' knot, so that re-tessellation recomputes handles only for retyped knots.
    ''' </summary>
    Public Function Change(ByRef pData As AS_Panel.AS_ExportBisetKnot, ByVal pChangeType As AS_BisetPolyline.ChangeTyp, ByVal pSetVektoren As Boolean) As Boolean
        Dim Knot As AS_BisetKnot
        Dim KnotPrev As AS_BisetKnot
        Dim mX As Double
        Dim mY As Double
        Dim changePolyline As Boolean = False
        Dim mNeigung As Double = 0
        Dim mNeigungY As Double = 0
        Dim mNeigungRad As Double = 0
        For Intaktuell As Integer = 0 To _Knots.Count - 1
            Knot = _Knots.Item(Intaktuell)
            Knot.SetVektoren = False
            If Knot.IsMarkiert Then
                Select Case pChangeType
                    ' Setting the previous handle applies to Knick_Prev, Knick_Both and Linear;
                    ' the other types ignore it.
                    Case ChangeTyp.Prev
                        Select Case Knot.Type
                            Case AS_BisetKnot.AS_BisetKnotType.Knick_Point
                            Case AS_BisetKnot.AS_BisetKnotType.Knick_Prev
                                Knot.X_Prev = pData.X
                                Knot.Y_Prev = pData.Y
                            Case AS_BisetKnot.AS_BisetKnotType.Knick_Next
                            Case AS_BisetKnot.AS_BisetKnotType.Knick_Both
                                Knot.X_Prev = pData.X
                                Knot.Y_Prev = pData.Y
                            Case AS_BisetKnot.AS_BisetKnotType.Linear
                                ' A linear knot inside the path stays smooth: the next handle
                                ' keeps its length, or a quarter of the outgoing segment if it was
                                ' collapsed, and is turned to the direction Mathe.VektorLaengs2d
                                ' returns from the new previous handle to the knot. At an open end
                                ' the handle is set alone.
                                If Not _IsClosed AndAlso Intaktuell = _Knots.Count - 1 Then
                                    Knot.X_Prev = pData.X
                                    Knot.Y_Prev = pData.Y
                                Else
                                    mNeigungRad = Mathe.Distance(Knot.X_Next, Knot.Y_Next, Knot.X, Knot.Y)
                                    If mNeigungRad < AS_Static.IdentischToleranz Then
                                        mNeigungRad = Knot.Laenge * 0.25
                                    End If
                                    Knot.X_Prev = pData.X
                                    Knot.Y_Prev = pData.Y
                                    If Mathe.VektorLaengs2d(Knot.X_Prev, Knot.Y_Prev, Knot.X, Knot.Y, mNeigung, mNeigungY) Then
                                        Knot.X_Next = Knot.X + mNeigungRad * mNeigung
                                        Knot.Y_Next = Knot.Y + mNeigungRad * mNeigungY
                                    End If
                                End If
                            Case AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                            Case AS_BisetKnot.AS_BisetKnotType.Linear_Next
                        End Select

                    ' Moves the knot and shifts both handles by the same offset. Example: knot
                    ' (5,5) with handles (4,5) and (6,5) moved to (10,0) gives mX -5, mY 5 and
                    ' handles (9,0) and (11,0).
                    Case ChangeTyp.Knot
                        mX = (Knot.X - pData.X)
                        mY = (Knot.Y - pData.Y)
                        Knot.X = pData.X
                        Knot.Y = pData.Y
                        Knot.X_Prev = Knot.X_Prev - mX
                        Knot.Y_Prev = Knot.Y_Prev - mY
                        Knot.X_Next = Knot.X_Next - mX
                        Knot.Y_Next = Knot.Y_Next - mY
                    ' Mirror of Prev for the next handle, for Knick_Next, Knick_Both and Linear;
                    ' the fallback length is a quarter of the incoming segment, read from the
                    ' previous knot.
                    Case ChangeTyp.ChangeNext
                        Select Case Knot.Type
                            Case AS_BisetKnot.AS_BisetKnotType.Knick_Point
                            Case AS_BisetKnot.AS_BisetKnotType.Knick_Prev
                            Case AS_BisetKnot.AS_BisetKnotType.Knick_Next
                                Knot.X_Next = pData.X
                                Knot.Y_Next = pData.Y
                            Case AS_BisetKnot.AS_BisetKnotType.Knick_Both
                                Knot.X_Next = pData.X
                                Knot.Y_Next = pData.Y
                            Case AS_BisetKnot.AS_BisetKnotType.Linear
                                If Not _IsClosed AndAlso Intaktuell = 0 Then
                                    Knot.X_Next = pData.X
                                    Knot.Y_Next = pData.Y
                                Else
                                    mNeigungRad = Mathe.Distance(Knot.X_Prev, Knot.Y_Prev, Knot.X, Knot.Y)

                                    If mNeigungRad < AS_Static.IdentischToleranz Then
                                        KnotPrev = _Knots.Item(PrevKnot(Intaktuell))
                                        mNeigungRad = KnotPrev.Laenge * 0.25
                                    End If
                                    Knot.X_Next = pData.X
                                    Knot.Y_Next = pData.Y
                                    If Mathe.VektorLaengs2d(Knot.X_Next, Knot.Y_Next, Knot.X, Knot.Y, mNeigung, mNeigungY) Then
                                        Knot.X_Prev = Knot.X + mNeigungRad * mNeigung
                                        Knot.Y_Prev = Knot.Y + mNeigungRad * mNeigungY
                                    End If
                                End If

                            Case AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                            Case AS_BisetKnot.AS_BisetKnotType.Linear_Next
                        End Select
                    Case ChangeTyp.Color
                        Knot.Color = pData.Color
                    Case ChangeTyp.Kenn
                        Knot.Kenn = pData.Kenn
                    Case ChangeTyp.Neigung
                        Knot.Neigung = pData.Neigung
                    ' A type change flags the knot and sets changePolyline, so handles of retyped
                    ' knots are recomputed once after the loop; an unknown code gives Knick_Point.
                    Case ChangeTyp.Type
                        Dim TypeKnot As AS_BisetKnot.AS_BisetKnotType = AS_BisetKnot.AS_BisetKnotType.Knick_Point

                        Select Case pData.TypNr
                            Case 0
                                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Point
                            Case 1
                                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Prev
                            Case 2
                                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Next
                            Case 3
                                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Both
                            Case 4
                                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Linear
                            Case 5
                                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                            Case 6
                                TypeKnot = AS_BisetKnot.AS_BisetKnotType.Linear_Next

                        End Select
                        Knot.Type = TypeKnot

                        Knot.SetVektoren = True

                        changePolyline = True
                    Case ChangeTyp.IsEcke
                        Knot.IsEcke = pData.IsEcke
                    Case ChangeTyp.RadiusType
                        Dim RadiusTyp As AS_BisetKnot.AS_BisetKnotRadiusType = AS_BisetKnot.AS_BisetKnotRadiusType.Point

                        Select Case pData.RadiusTyp
                            Case 0
                                RadiusTyp = AS_BisetKnot.AS_BisetKnotRadiusType.Point
                            Case 1
                                RadiusTyp = AS_BisetKnot.AS_BisetKnotRadiusType.Radius
                            Case 2
                                RadiusTyp = AS_BisetKnot.AS_BisetKnotRadiusType.Eckbrechen
                        End Select
                        Knot.RadiusType = RadiusTyp
                    Case ChangeTyp.Radius
                        Knot.Radius = pData.Radius
                End Select
            End If
        Next
        If changePolyline Then
            Createpolyline(True, True)
        End If

        Change = True

    End Function


    ''' <summary>
    ''' Reshapes each marked corner by moving the knot back along its incoming segment and, except
    ''' for RadiusBisPunkt, adding a second knot forward along the outgoing segment. pEckType
    ''' decides the setback distances; both must exceed BezierMinEckBearbeitunsLength and, for the
    ''' two-knot case, stay shorter than the adjoining segments. The list is rebuilt through Add and
    ''' closed again; only Radius and RadiusBisPunkt re-tessellate.
    ''' </summary>
    Public Function EckeBearbeiten(ByRef pData As AS_Panel.AS_ExportBisetKnot, ByVal pEckType As AS_BisetPolyline.EckType) As Boolean
        Dim Knot As AS_BisetKnot
        Dim KnotPrev As AS_BisetKnot
        Dim KnotSpiegelung As AS_BisetKnot = Nothing
        Dim LaengeRadLocal As Double = 0
        Dim L1 As Double = 0
        Dim x As Double = 0
        Dim y As Double = 0
        Dim x1 As Double = 0
        Dim y1 As Double = 0
        Dim XKreuzung As Double
        Dim YKreuzung As Double
        Dim KreuzungLaenge1 As Double = 0
        Dim KreuzungLaenge2 As Double = 0
        Dim LaengeRad As Double = 0
        Dim KnotsProzessSum As Integer
        Dim KnotsProzess As Integer
        Dim TypeKnot As AS_BisetKnot.AS_BisetKnotType = AS_BisetKnot.AS_BisetKnotType.Knick_Point
        Dim istEckeBearbeiten As Boolean = False
        Dim spiegeln As Boolean = False
        Dim bearbeitungspolyline As Boolean = False
        Dim minLaenge As Double = AS_Static.BezierMinEckBearbeitunsLength

        Dim KnotKopie As New ArrayList
        Dim Intaktuell As Integer

        For Intaktuell = 0 To _Knots.Count - 1
            Knot = _Knots.Item(Intaktuell)
            Knot.SetVektoren = False
            KnotKopie.Add(Knot)
        Next

        _Knots.Clear()
        ' On an open path the end knots have no corner and are skipped; a closed path processes
        ' all knots.
        KnotsProzess = 1
        KnotsProzessSum = KnotKopie.Count - 2
        If _IsClosed Then
            KnotsProzess = 0
            KnotsProzessSum = KnotKopie.Count - 1
        End If

        '##################### ecken bearbeiten 
        For Intaktuell = 0 To KnotKopie.Count - 1
            Knot = KnotKopie.Item(Intaktuell)

            ' Uses the count overload of PrevKnot because _Knots was just cleared and the copy is
            ' being walked.
            KnotPrev = KnotKopie.Item(PrevKnot(KnotKopie.Count, Intaktuell))
            TypeKnot = AS_BisetKnot.AS_BisetKnotType.Knick_Point
            spiegeln = False
            If Knot.IsMarkiert AndAlso Intaktuell > KnotsProzess - 1 AndAlso Intaktuell < KnotsProzessSum + 1 Then

                LaengeRadLocal = 0
                Select Case pEckType
                    ' Radius: lines parallel to both segments, offset by the radius to their left,
                    ' meet at the arc centre; its distance along the incoming direction is the
                    ' setback. Example: incoming (1,0), outgoing (0,1) and radius 2 put the lines
                    ' through (0,2) and (-2,0), meeting at (-2,2), so both setbacks are 2.
                    Case EckType.Radius
                        istEckeBearbeiten = False
                        If pData.Radius > minLaenge Then
                            L1 = pData.Radius

                            If Mathe.KreuzungsPunkt2d(L1 * -KnotPrev.nvY, L1 * KnotPrev.nvX, KnotPrev.nvX, KnotPrev.nvY, L1 * -Knot.nvY, L1 * Knot.nvX, Knot.nvX, Knot.nvY, XKreuzung, YKreuzung) Then
                                LaengeRadLocal = Abs(Mathe.TransformBy(XKreuzung, YKreuzung, KnotPrev.nvX, KnotPrev.nvY, 0, 0))
                                LaengeRad = LaengeRadLocal
                            End If

                        End If
                    ' RadiusBisPunkt acts only when the two segments differ in length by more than
                    ' twice the tolerance; the setback is the shorter length.
                    Case EckType.RadiusBisPunkt
                        istEckeBearbeiten = False
                        If Abs(Knot.Laenge - KnotPrev.Laenge) > AS_Static.IdentischToleranz * 2 Then
                            LaengeRadLocal = Min(Knot.Laenge, KnotPrev.Laenge)
                            LaengeRad = LaengeRadLocal
                        End If

                    ' Diagonal: pData.X is the chamfer length. Half of it is tried on both sides,
                    ' the resulting chamfer L1 is measured and the setback scaled by pData.X / L1.
                    ' Example: at a right angle with pData.X = 4, setbacks of 2 give L1 of about
                    ' 2.83, so the setback becomes about 2.83 and the chamfer 4.
                    Case EckType.Diagonal
                        istEckeBearbeiten = True
                        If pData.X > minLaenge Then
                            LaengeRadLocal = pData.X / 2
                            LaengeRad = pData.X / 2
                            x = LaengeRadLocal * Knot.nvX
                            y = LaengeRadLocal * Knot.nvY


                            x1 = -(LaengeRadLocal * KnotPrev.nvX)
                            y1 = -(LaengeRadLocal * KnotPrev.nvY)

                            L1 = Mathe.Distance(x, y, x1, y1)
                            If L1 > minLaenge Then
                                LaengeRadLocal = (pData.X / 2) * (pData.X / L1)
                                LaengeRad = LaengeRadLocal
                            Else
                                LaengeRadLocal = 0
                            End If
                        End If
                    ' Laenge uses pData.X on both sides; Laengen uses pData.X_Prev along the
                    ' outgoing and pData.X along the incoming segment.
                    Case EckType.Laenge
                        istEckeBearbeiten = True
                        LaengeRadLocal = pData.X
                        LaengeRad = pData.X

                    Case EckType.Laengen
                        istEckeBearbeiten = True
                        LaengeRadLocal = pData.X_Prev
                        LaengeRad = pData.X

                End Select
                If LaengeRadLocal > minLaenge AndAlso LaengeRad > minLaenge Then
                    ' RadiusBisPunkt moves the single knot instead of adding one: along the
                    ' incoming segment by the outgoing length when that is shorter, becoming
                    ' Linear_Prev, otherwise along the outgoing segment by the incoming length,
                    ' becoming Linear_Next. Example: incoming 10 and outgoing 4 move the knot 4
                    ' back toward its predecessor.
                    If pEckType = EckType.RadiusBisPunkt Then

                        If Knot.Laenge < KnotPrev.Laenge Then
                            x = -LaengeRad * KnotPrev.nvX
                            y = -LaengeRad * KnotPrev.nvY
                            Knot.X += x
                            Knot.Y += y
                            Knot.X_Prev = Knot.X
                            Knot.Y_Prev = Knot.Y
                            Knot.X_Next = Knot.X
                            Knot.Y_Next = Knot.Y
                            Knot.IsEcke = istEckeBearbeiten
                            Knot.Radius = 0
                            Knot.Type = AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                            Knot.SetVektoren = True
                            bearbeitungspolyline = True
                        Else
                            x = LaengeRadLocal * Knot.nvX
                            y = LaengeRadLocal * Knot.nvY
                            Knot.X += x
                            Knot.Y += y
                            Knot.X_Prev = Knot.X
                            Knot.Y_Prev = Knot.Y
                            Knot.X_Next = Knot.X
                            Knot.Y_Next = Knot.Y
                            Knot.IsEcke = istEckeBearbeiten
                            Knot.Radius = 0
                            Knot.Type = AS_BisetKnot.AS_BisetKnotType.Linear_Next
                            Knot.SetVektoren = True
                            bearbeitungspolyline = True
                        End If

                    Else
                        ' The new knot sits at the setback along the outgoing segment with
                        ' collapsed handles, radius 0 and type Knick_Point; the original knot
                        ' moves back along the incoming segment, gets the same corner settings and
                        ' keeps its own type unless the corner is a radius.
                        If LaengeRadLocal < Knot.Laenge - AS_Static.IdentischToleranz AndAlso LaengeRad < KnotPrev.Laenge - AS_Static.IdentischToleranz Then
                            x = LaengeRadLocal * Knot.nvX
                            y = LaengeRadLocal * Knot.nvY
                            KnotSpiegelung = New AS_BisetKnot(Knot.X + x, Knot.Y + y, Knot.X + x, Knot.Y + y, Knot.X + x, Knot.Y + y, Knot.Kenn, Knot.Color, istEckeBearbeiten, TypeKnot)

                            KnotSpiegelung.Radius = 0
                            KnotSpiegelung.RadiusType = AS_BisetKnot.AS_BisetKnotRadiusType.Point

                            spiegeln = True
                            x = -(LaengeRad * KnotPrev.nvX)
                            y = -(LaengeRad * KnotPrev.nvY)

                            Knot.X += x
                            Knot.Y += y
                            Knot.X_Prev = Knot.X
                            Knot.Y_Prev = Knot.Y
                            Knot.X_Next = Knot.X
                            Knot.Y_Next = Knot.Y
                            Knot.IsEcke = istEckeBearbeiten
                            Knot.Radius = 0
                            Knot.RadiusType = AS_BisetKnot.AS_BisetKnotRadiusType.Point


                            ' For a radius the pair becomes Linear_Prev and Linear_Next and both
                            ' are flagged, so Createpolyline(True, True) bends the segment between
                            ' them into the fillet.
                            If pEckType = EckType.Radius Then
                                bearbeitungspolyline = True
                                Knot.Type = AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                                KnotSpiegelung.Type = AS_BisetKnot.AS_BisetKnotType.Linear_Next

                                Knot.SetVektoren = True
                                KnotSpiegelung.SetVektoren = True
                            End If
                        End If

                    End If

                End If
            End If
            ' Add also refreshes the stored direction and length of the knot added before, so the
            ' shortened segments are measured again.
            Add(Knot, False)
            If spiegeln Then
                Add(KnotSpiegelung, False)
            End If
        Next
        If _IsClosed Then
            Close(False)
        End If

        If bearbeitungspolyline Then

            Createpolyline(True, True)
        End If


        EckeBearbeiten = True

    End Function

    ''' <summary>
    ''' Only meaningful for an open path with at least two knots; tests whether the point lies
    ''' within IdentischToleranz of the first or of the last knot.
    ''' </summary>
    Public Function IsOnFirstLast(ByVal pIsFirst As Boolean, ByVal pX As Double, ByVal pY As Double) As Boolean
        If Not _IsClosed AndAlso _Knots.Count > 1 Then
            Dim VertexStart As AS_BisetKnot
            Dim VertexEnd As AS_BisetKnot
            If pIsFirst Then
                VertexStart = _Knots.Item(0)

                If Mathe.Distance(pX, pY, VertexStart.X, VertexStart.Y) < AS_Static.IdentischToleranz Then
                    Return True
                End If
            Else
                VertexEnd = _Knots.Item(_Knots.Count - 1)
                If Mathe.Distance(pX, pY, VertexEnd.X, VertexEnd.Y) < AS_Static.IdentischToleranz Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes one save record per knot after dataIndex and needs a tessellated path of at least two
    ''' points. The first record's Kenn is typeNr, plus 1 for an open path, later records 0. Knot
    ''' position and handles fill X1 to Z2 in order, Layer packs Kenn times 10 plus 1 for a corner,
    ''' and Sicht packs the radius and its type code. The return value is boxed as Object.
    ''' </summary>
    Public Function GetData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData As AS_Panel.AS_SaveData())
        If _Polyline.Count < 2 Then
            Return False
        End If
        Dim Knot As AS_BisetKnot
        Dim intScheibe As Integer
        Dim radiusTyp As Integer
        Dim rundiusLong As Long

        For Knot_akt = 0 To _Knots.Count - 1
            Knot = _Knots.Item(Knot_akt)
            dataIndex = dataIndex + 1
            If Knot_akt = 0 Then
                pData(dataIndex).Kenn = typeNr
                If Not _IsClosed Then
                    pData(dataIndex).Kenn += 1
                End If
            Else
                pData(dataIndex).Kenn = 0
            End If
            pData(dataIndex).X1 = Knot.X
            pData(dataIndex).Y1 = Knot.Y
            pData(dataIndex).Z1 = Knot.X_Prev
            pData(dataIndex).X2 = Knot.Y_Prev
            pData(dataIndex).Y2 = Knot.X_Next
            pData(dataIndex).Z2 = Knot.Y_Next
            pData(dataIndex).Wnkl = Knot.Neigung
            pData(dataIndex).Farb = Knot.Color
            Select Case Knot.Type
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Point
                    pData(dataIndex).St_art = 0
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Prev
                    pData(dataIndex).St_art = 1
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Next
                    pData(dataIndex).St_art = 2
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Both
                    pData(dataIndex).St_art = 3
                Case AS_BisetKnot.AS_BisetKnotType.Linear
                    pData(dataIndex).St_art = 4
                Case AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                    pData(dataIndex).St_art = 5
                Case AS_BisetKnot.AS_BisetKnotType.Linear_Next
                    pData(dataIndex).St_art = 6
            End Select
            pData(dataIndex).Layer = ((Knot.Kenn) * 10)
            If Knot.IsEcke Then
                pData(dataIndex).Layer += 1
            End If

            intScheibe = 0
            Select Case Knot.RadiusType
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Point
                    intScheibe = 0
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Radius
                    intScheibe = 1
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Eckbrechen
                    intScheibe = 2
            End Select
            ' Assigning the Double to a Long rounds to the nearest whole number, so radii keep
            ' four decimals and anything above 1 is stored as 1. Example: radius 0.25 of type
            ' Radius gives 2500 * 10 + 1 = 25001.
            rundiusLong = (Min(Knot.Radius, 1) * 10000.0)
            pData(dataIndex).Sicht = (rundiusLong * 10) + intScheibe

        Next
        Return True

    End Function

    ''' <summary>
    ''' Same packing as GetData into the export record's fields, with kenn_sp marking the start
    ''' record and layer_sp and sicht_sp holding the packed values.
    ''' </summary>
    Public Function GetASData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData As AS_Panel.AS_ExportData())
        If _Polyline.Count < 2 Then
            Return False
        End If
        Dim Knot As AS_BisetKnot
        Dim intScheibe As Integer
        Dim radiusTyp As Integer
        Dim rundiusLong As Long

        For Knot_akt = 0 To _Knots.Count - 1
            Knot = _Knots.Item(Knot_akt)
            dataIndex = dataIndex + 1
            If Knot_akt = 0 Then
                pData(dataIndex).kenn_sp = typeNr
                If Not _IsClosed Then
                    pData(dataIndex).kenn_sp += 1
                End If
            Else
                pData(dataIndex).kenn_sp = 0
            End If
            pData(dataIndex).w1_sp = Knot.X
            pData(dataIndex).h1_sp = Knot.Y
            pData(dataIndex).t1_sp = Knot.X_Prev
            pData(dataIndex).w2_sp = Knot.Y_Prev
            pData(dataIndex).h2_sp = Knot.X_Next
            pData(dataIndex).t2_sp = Knot.Y_Next
            pData(dataIndex).wnkl_sp = Knot.Neigung
            pData(dataIndex).farb_sp = Knot.Color
            Select Case Knot.Type
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Point
                    pData(dataIndex).st_art_sp = 0
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Prev
                    pData(dataIndex).st_art_sp = 1
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Next
                    pData(dataIndex).st_art_sp = 2
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Both
                    pData(dataIndex).st_art_sp = 3
                Case AS_BisetKnot.AS_BisetKnotType.Linear
                    pData(dataIndex).st_art_sp = 4
                Case AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                    pData(dataIndex).st_art_sp = 5
                Case AS_BisetKnot.AS_BisetKnotType.Linear_Next
                    pData(dataIndex).st_art_sp = 6
            End Select
            pData(dataIndex).layer_sp = ((Knot.Kenn) * 10)
            If Knot.IsEcke Then
                pData(dataIndex).layer_sp += 1
            End If

            intScheibe = 0
            Select Case Knot.RadiusType
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Point
                    intScheibe = 0
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Radius
                    intScheibe = 1
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Eckbrechen
                    intScheibe = 2
            End Select
            rundiusLong = (Min(Knot.Radius, 1) * 10000.0)
            pData(dataIndex).sicht_sp = (rundiusLong * 10) + intScheibe

        Next
        Return True

    End Function

    ''' <summary>
    ''' Same packing as GetData into save records.
    ''' </summary>
    Public Function GetSaveData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData As AS_Panel.AS_SaveData())
        If _Polyline.Count < 2 Then
            Return False
        End If
        Dim Knot As AS_BisetKnot
        Dim intScheibe As Integer
        Dim radiusTyp As Integer
        Dim rundiusLong As Long

        For Knot_akt = 0 To _Knots.Count - 1
            Knot = _Knots.Item(Knot_akt)
            dataIndex = dataIndex + 1
            If Knot_akt = 0 Then
                pData(dataIndex).Kenn = typeNr
                If Not _IsClosed Then
                    pData(dataIndex).Kenn += 1
                End If
            Else
                pData(dataIndex).Kenn = 0
            End If
            pData(dataIndex).X1 = Knot.X
            pData(dataIndex).Y1 = Knot.Y
            pData(dataIndex).Z1 = Knot.X_Prev
            pData(dataIndex).X2 = Knot.Y_Prev
            pData(dataIndex).Y2 = Knot.X_Next
            pData(dataIndex).Z2 = Knot.Y_Next
            pData(dataIndex).Wnkl = Knot.Neigung
            pData(dataIndex).Farb = Knot.Color
            Select Case Knot.Type
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Point
                    pData(dataIndex).St_art = 0
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Prev
                    pData(dataIndex).St_art = 1
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Next
                    pData(dataIndex).St_art = 2
                Case AS_BisetKnot.AS_BisetKnotType.Knick_Both
                    pData(dataIndex).St_art = 3
                Case AS_BisetKnot.AS_BisetKnotType.Linear
                    pData(dataIndex).St_art = 4
                Case AS_BisetKnot.AS_BisetKnotType.Linear_Prev
                    pData(dataIndex).St_art = 5
                Case AS_BisetKnot.AS_BisetKnotType.Linear_Next
                    pData(dataIndex).St_art = 6
            End Select
            pData(dataIndex).Layer = ((Knot.Kenn) * 10)
            If Knot.IsEcke Then
                pData(dataIndex).Layer += 1
            End If

            intScheibe = 0
            Select Case Knot.RadiusType
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Point
                    intScheibe = 0
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Radius
                    intScheibe = 1
                Case AS_BisetKnot.AS_BisetKnotRadiusType.Eckbrechen
                    intScheibe = 2
            End Select
            rundiusLong = (Min(Knot.Radius, 1) * 10000.0)
            pData(dataIndex).Sicht = (rundiusLong * 10) + intScheibe

        Next
        Return True

    End Function

    ''' <summary>
    ''' Reads one save record back into a knot and appends it through Add, undoing the packing of
    ''' GetData. Example: Layer 25 gives Kenn 2 and a corner flag, and Sicht 25001 gives Radius 0.25
    ''' with type Radius. Any nonzero remainder of Layer counts as a corner. The start record's
    ''' closed marker is not read here, so closing and tessellating are left to the caller.
    ''' </summary>
    Public Sub Add(ByVal dataIndex As Integer, ByRef pData As AS_Panel.AS_SaveData())
        Dim Knot As New AS_BisetKnot
        Dim layer As Double
        Dim drittel As Double
        Dim sicht As Double
        Dim sichtRundung As Integer

        Knot.X = pData(dataIndex).X1
        Knot.Y = pData(dataIndex).Y1
        Knot.X_Prev = pData(dataIndex).Z1
        Knot.Y_Prev = pData(dataIndex).X2
        Knot.X_Next = pData(dataIndex).Y2
        Knot.Y_Next = pData(dataIndex).Z2
        Knot.Neigung = pData(dataIndex).Wnkl
        Knot.Color = pData(dataIndex).Farb
        ' Unknown St_art codes leave the type set by the parameterless AS_BisetKnot constructor.
        Select Case pData(dataIndex).St_art

            Case 0
                Knot.Type = AS_BisetKnot.AS_BisetKnotType.Knick_Point
            Case 1
                Knot.Type = AS_BisetKnot.AS_BisetKnotType.Knick_Prev
            Case 2
                Knot.Type = AS_BisetKnot.AS_BisetKnotType.Knick_Next
            Case 3
                Knot.Type = AS_BisetKnot.AS_BisetKnotType.Knick_Both
            Case 4
                Knot.Type = AS_BisetKnot.AS_BisetKnotType.Linear
            Case 5
                Knot.Type = AS_BisetKnot.AS_BisetKnotType.Linear_Prev
            Case 6
                Knot.Type = AS_BisetKnot.AS_BisetKnotType.Linear_Next

        End Select
        layer = Fix(pData(dataIndex).Layer / 10)
        drittel = (pData(dataIndex).Layer - (layer * 10))
        Knot.Kenn = layer
        If drittel = 0 Then
            Knot.IsEcke = False
        Else
            Knot.IsEcke = True
        End If
        sicht = Fix(pData(dataIndex).Sicht / 10)
        sichtRundung = pData(dataIndex).Sicht - (sicht * 10)
        Knot.Radius = sicht / 10000.0

        Select Case sichtRundung
            Case 0
                Knot.RadiusType = AS_BisetKnot.AS_BisetKnotRadiusType.Point
            Case 1
                Knot.RadiusType = AS_BisetKnot.AS_BisetKnotRadiusType.Radius
            Case 2
                Knot.RadiusType = AS_BisetKnot.AS_BisetKnotRadiusType.Eckbrechen
        End Select
        Add(Knot, False)

    End Sub

    ''' <summary>
    ''' Scales every knot and handle per axis and then offsets it: new = offset + old * factor.
    ''' Example: pX 10 and pFaktorX -1 map x = 3 to 7, mirroring across x = 5. A negative factor on
    ''' one axis reverses the orientation, so a closed path whose area turns negative is reversed;
    ''' the tessellation is not refreshed.
    ''' </summary>
    Public Sub MoveVertexes(ByVal pX As Double, ByVal pFaktorX As Double, ByVal pY As Double, ByVal pFaktorY As Double)

        Dim Knot As AS_BisetKnot
        Dim KnotKopie As New ArrayList
        Dim Intaktuell As Integer

        For Intaktuell = 0 To _Knots.Count - 1
            Knot = _Knots.Item(Intaktuell)
            KnotKopie.Add(Knot)
        Next

        _Knots.Clear()
        For Intaktuell = 0 To KnotKopie.Count - 1
            Knot = KnotKopie.Item(Intaktuell)

            Knot.X_Prev = pX + Knot.X_Prev * pFaktorX
            Knot.Y_Prev = pY + Knot.Y_Prev * pFaktorY
            Knot.X = pX + Knot.X * pFaktorX
            Knot.Y = pY + Knot.Y * pFaktorY
            Knot.X_Next = pX + Knot.X_Next * pFaktorX
            Knot.Y_Next = pY + Knot.Y_Next * pFaktorY

            ' Re-adding recomputes segment directions and lengths for the moved positions.
            Add(Knot, False)

        Next
        If _IsClosed Then
            Close(False)
            If _Area < 0 Then
             ReversDirection()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Rotates every knot and handle about the origin by combining each point with (pVektorX,
    ''' pVektorY) and its perpendicular through Mathe.TransformBy. With pRevers, Y is negated before
    ''' and after the transform, which applies it in a mirrored frame and so reverses its turning
    ''' sense. The list is rebuilt through Add and a closed path is reoriented when its area turns
    ''' negative.
    ''' </summary>
    Public Sub RotateVertexes(ByVal pVektorX As Double, ByVal pVektorY As Double, ByVal pRevers As Boolean)
        Dim Knot As AS_BisetKnot
        Dim KnotKopie As New ArrayList
        Dim Intaktuell As Integer
        Dim X As Double
        Dim Y As Double

        For Intaktuell = 0 To _Knots.Count - 1
            Knot = _Knots.Item(Intaktuell)
            KnotKopie.Add(Knot)
        Next

        _Knots.Clear()
        If pRevers Then
            For Intaktuell = 0 To KnotKopie.Count - 1
                Knot = KnotKopie.Item(Intaktuell)

                X = 0
                Y = 0
                X = Mathe.TransformBy(0, 0, pVektorX, pVektorY, Knot.X_Prev, -Knot.Y_Prev)
                Y = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, Knot.X_Prev, -Knot.Y_Prev)
                Knot.X_Prev = X
                Knot.Y_Prev = -Y

                X = Mathe.TransformBy(0, 0, pVektorX, pVektorY, Knot.X, -Knot.Y)
                Y = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, Knot.X, -Knot.Y)
                Knot.X = X
                Knot.Y = -Y

                X = Mathe.TransformBy(0, 0, pVektorX, pVektorY, Knot.X_Next, -Knot.Y_Next)
                Y = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, Knot.X_Next, -Knot.Y_Next)
                Knot.X_Next = X
                Knot.Y_Next = -Y
                Add(Knot, False)

            Next
        Else

            For Intaktuell = 0 To KnotKopie.Count - 1
                Knot = KnotKopie.Item(Intaktuell)

                X = 0
                Y = 0
                X = Mathe.TransformBy(0, 0, pVektorX, pVektorY, Knot.X_Prev, Knot.Y_Prev)
                Y = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, Knot.X_Prev, Knot.Y_Prev)
                Knot.X_Prev = X
                Knot.Y_Prev = Y

                X = Mathe.TransformBy(0, 0, pVektorX, pVektorY, Knot.X, Knot.Y)
                Y = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, Knot.X, Knot.Y)
                Knot.X = X
                Knot.Y = Y

                X = Mathe.TransformBy(0, 0, pVektorX, pVektorY, Knot.X_Next, Knot.Y_Next)
                Y = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, Knot.X_Next, Knot.Y_Next)
                Knot.X_Next = X
                Knot.Y_Next = Y
                Add(Knot, False)

            Next

        End If
        If _IsClosed Then
            Close(False)
            If _Area < 0 Then
                ReversDirection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same per-point transform as the mirrored branch of RotateVertexes, but with (pX, pY) passed
    ''' as origin; a closed path is closed again but not reoriented.
    ''' </summary>
    Public Sub VertexesTransformBy(ByVal pX As Double, ByVal pY As Double, ByVal pVektorX As Double, ByVal pVektorY As Double)
        Dim Knot As AS_BisetKnot
        Dim KnotKopie As New ArrayList
        Dim Intaktuell As Integer

        Dim X As Double
        Dim Y As Double
        For Intaktuell = 0 To _Knots.Count - 1
            Knot = _Knots.Item(Intaktuell)
            KnotKopie.Add(Knot)
        Next

        _Knots.Clear()
        For Intaktuell = 0 To KnotKopie.Count - 1
            Knot = KnotKopie.Item(Intaktuell)

            X = 0
            Y = 0

            X = Mathe.TransformBy(pX, pY, pVektorX, pVektorY, Knot.X_Prev, -Knot.Y_Prev)
            Y = Mathe.TransformBy(pX, pY, -pVektorY, pVektorX, Knot.X_Prev, -Knot.Y_Prev)
            Knot.X_Prev = X
            Knot.Y_Prev = -Y

            X = Mathe.TransformBy(pX, pY, pVektorX, pVektorY, Knot.X, -Knot.Y)
            Y = Mathe.TransformBy(pX, pY, -pVektorY, pVektorX, Knot.X, -Knot.Y)
            Knot.X = X
            Knot.Y = -Y

            X = Mathe.TransformBy(pX, pY, pVektorX, pVektorY, Knot.X_Next, -Knot.Y_Next)
            Y = Mathe.TransformBy(pX, pY, -pVektorY, pVektorX, Knot.X_Next, -Knot.Y_Next)
            Knot.X_Next = X
            Knot.Y_Next = -Y

            Add(Knot, False)

        Next

        If _IsClosed Then
            Close(False)

        End If
    End Sub


    ''' <summary>
    ''' Builds a new instance whose knots are each knot's Clone for the import system and the
    ''' current panel system transformed to the surface angle and pNeigung. The copy is closed like
    ''' the original and tessellated with the handles as cloned.
    ''' </summary>
    Public Function Clone(ByVal pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pSurfaceAngleVektor As AS_Vector2d, ByVal pNeigung As Double) As AS_BisetPolyline
        Dim CoordinatenSystemNachher As AS_CoordinatenSystem = New AS_CoordinatenSystem(pSurfaceAngleVektor, pNeigung)
        Dim CoordinatenSystemCurrAktuel As AS_CoordinatenSystem = New AS_CoordinatenSystem(pCurrKoordinaten)
        Dim CoordinatenSystemCurr As AS_CoordinatenSystem = CoordinatenSystemCurrAktuel.TransformTo(CoordinatenSystemNachher)
        Dim s As New AS_BisetPolyline(True)
        Dim k As AS_BisetKnot
        Dim c1 As AS_BisetKnot
        Dim i As Integer
        For i = 0 To _Knots.Count - 1
            k = _Knots.Item(i)
            c1 = k.Clone(pImportKoordinaten, CoordinatenSystemCurr)
            s.Add(c1, False)
        Next


        If _IsClosed Then
            s.Close(False)

        End If
        s.Createpolyline(False, False)

        Return s
    End Function

    ''' <summary>
    ''' Builds a new instance from each knot's Clone, closed like the original and tessellated
    ''' without recomputing handles.
    ''' </summary>
    Public Function Clone() As AS_BisetPolyline
        Dim s As New AS_BisetPolyline(True)
        Dim k As AS_BisetKnot
        Dim c As AS_BisetKnot
        Dim i As Integer
        For i = 0 To _Knots.Count - 1
            k = _Knots.Item(i)
            c = k.Clone()
            s.Add(c, False)
        Next

        If _IsClosed Then
            s.Close(False)
        End If
        s.Createpolyline(False, False)

        Return s
    End Function

    ''' <summary>
    ''' Writes one 3D record per tessellated point after pDataIndex, with point 0 repeated for a
    ''' closed ring. Each local point is mapped through the transformed panel system, and Unten* is
    ''' the same point moved pTiefe against that system's Z axis. Color receives pTypeNr and Kenn
    ''' receives pIndex; the caller must size pData.
    ''' </summary>
    Public Sub GetFaces(ByRef pDataIndex As Integer, ByVal pTypeNr As Integer, ByVal pIndex As Integer, ByVal pTiefe As Double, ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pData As AS_Panel.AS_ExportBisetVertex3d(), ByVal pSurfaceAngleVektor As AS_Vector2d, ByVal pNeigung As Double, ByVal pIsEnabled As Boolean)

        Dim InMax As Integer = _Polyline.Count - 1
        Dim CoordinatenSystemNachher As AS_CoordinatenSystem = New AS_CoordinatenSystem(pSurfaceAngleVektor, pNeigung)
        Dim CoordinatenSystemCurrAktuel As AS_CoordinatenSystem = New AS_CoordinatenSystem(pKoordinaten)
        Dim CoordinatenSystemCurr As AS_CoordinatenSystem = CoordinatenSystemCurrAktuel.TransformTo(CoordinatenSystemNachher)

        Dim s As AS_Vertex2d
        Dim X As Double
        Dim Y As Double
        If _Polyline.IsClosed Then

            InMax = _Polyline.Count
        End If
        For i = 0 To InMax
            If i = _Polyline.Count Then
                s = _Polyline.Vertex(0)
            Else
                s = _Polyline.Vertex(i)
            End If
            X = s.X
            Y = s.Y
            pDataIndex = pDataIndex + 1
            pData(pDataIndex).Color = pTypeNr
            pData(pDataIndex).Kenn = pIndex

            pData(pDataIndex).IsEnabled = pIsEnabled
            pData(pDataIndex).X = CoordinatenSystemCurr.Origin.X + X * CoordinatenSystemCurr.VektorX.X + Y * CoordinatenSystemCurr.VektorY.X
            pData(pDataIndex).Y = CoordinatenSystemCurr.Origin.Y + X * CoordinatenSystemCurr.VektorX.Y + Y * CoordinatenSystemCurr.VektorY.Y
            pData(pDataIndex).Z = CoordinatenSystemCurr.Origin.Z + X * CoordinatenSystemCurr.VektorX.Z + Y * CoordinatenSystemCurr.VektorY.Z
            pData(pDataIndex).UntenX = pData(pDataIndex).X + (-pTiefe * CoordinatenSystemCurr.VektorZ.X)
            pData(pDataIndex).UntenY = pData(pDataIndex).Y + (-pTiefe * CoordinatenSystemCurr.VektorZ.Y)
            pData(pDataIndex).UntenZ = pData(pDataIndex).Z + (-pTiefe * CoordinatenSystemCurr.VektorZ.Z)

        Next

    End Sub

    ''' <summary>
    ''' Builds a closed prism from the tessellated ring: a face through the mapped points with
    ''' normal +Z, a face pTiefe below with normal -Z, and one quad side face per edge. Open
    ''' polylines return an empty list. The two cap faces are inserted at the front, so a ring of 4
    ''' points yields 6 faces: the two caps, then 4 sides.
    ''' </summary>
    Public Function GetFaces3d(ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pTiefe As Double, ByVal pSurfaceAngleVektor As AS_Vector2d, ByVal pNeigung As Double) As ArrayList

        Dim InMax As Integer = _Polyline.Count - 1
        Dim s As AS_Vertex2d
        Dim xil As Double
        Dim yil As Double
        Dim zil As Double
        Dim xol As Double
        Dim yol As Double
        Dim zol As Double
        Dim xyl As Double
        Dim yyl As Double
        Dim zyl As Double
        Dim xor_ As Double
        Dim yor As Double
        Dim zor As Double

        Dim x As Double
        Dim y As Double
        Dim z As Double


        Dim FaceListe As ArrayList = New ArrayList
        If _Polyline.IsClosed Then
            InMax = _Polyline.Count
        Else
            Return FaceListe
        End If

        xil = 0
        yil = 0
        zil = 0
        xol = 0
        yol = 0
        zol = 0
        xyl = 0
        yyl = 0
        zyl = 0
        xor_ = 0
        yor = 0
        zor = 0


        Dim CoordinatenSystemCurr As AS_CoordinatenSystem
        Dim CoordinatenSystemNachher As AS_CoordinatenSystem = New AS_CoordinatenSystem(pSurfaceAngleVektor, pNeigung)
        Dim CoordinatenSystemCurrAktuel As AS_CoordinatenSystem = New AS_CoordinatenSystem(pKoordinaten)
        CoordinatenSystemCurr = CoordinatenSystemCurrAktuel.TransformTo(CoordinatenSystemNachher)
        Dim FaceLinks As AS_Face_vi = New AS_Face_vi(New AS_Vector3d(CoordinatenSystemCurr.VektorZ.X, CoordinatenSystemCurr.VektorZ.Y, CoordinatenSystemCurr.VektorZ.Z), AS_Face_vi.Typ.Clip, 0)
        Dim FaceRechts As New AS_Face_vi(New AS_Vector3d(-CoordinatenSystemCurr.VektorZ.X, -CoordinatenSystemCurr.VektorZ.Y, -CoordinatenSystemCurr.VektorZ.Z), AS_Face_vi.Typ.Clip, 1)


        Dim a As Integer = 1
        For i = 0 To InMax
            If i = _Polyline.Count Then
                s = _Polyline.Vertex(0)
            Else
                s = _Polyline.Vertex(i)
            End If
            x = s.X
            y = s.Y
            xil = CoordinatenSystemCurr.Origin.X + x * CoordinatenSystemCurr.VektorX.X + y * CoordinatenSystemCurr.VektorY.X
            yil = CoordinatenSystemCurr.Origin.Y + x * CoordinatenSystemCurr.VektorX.Y + y * CoordinatenSystemCurr.VektorY.Y
            zil = CoordinatenSystemCurr.Origin.Z + x * CoordinatenSystemCurr.VektorX.Z + y * CoordinatenSystemCurr.VektorY.Z
            xol = xil + (-pTiefe * CoordinatenSystemCurr.VektorZ.X)
            yol = yil + (-pTiefe * CoordinatenSystemCurr.VektorZ.Y)
            zol = zil + (-pTiefe * CoordinatenSystemCurr.VektorZ.Z)

            ' The repeated closing point is not added to the caps, which already form a ring.
            If Not (i = InMax) Then
                FaceLinks.Add(xil, yil, zil)
                FaceRechts.Add(xol, yol, zol)
            End If

            ' Each side quad runs current top, current bottom, previous bottom, previous top, with
            ' the previous values carried over from the last iteration. Side ids start at 2, after
            ' the caps' 0 and 1.
            If i > 0 Then

                a += 1

                Dim Face As New AS_Face_vi(New AS_Vector3d(CoordinatenSystemCurr.VektorZ.X, CoordinatenSystemCurr.VektorZ.Y, CoordinatenSystemCurr.VektorZ.Z), AS_Face_vi.Typ.Clip, a)
                Face.Add(xil, yil, zil)
                Face.Add(xol, yol, zol)
                Face.Add(xor_, yor, zor)
                Face.Add(xyl, yyl, zyl)
                Face.UpdateOrigVektor()
                FaceListe.Add(Face)
            End If

            xyl = xil
            yyl = yil
            zyl = zil
            xor_ = xol
            yor = yol
            zor = zol

        Next
        FaceListe.Insert(0, FaceRechts)
        FaceListe.Insert(0, FaceLinks)
        Return FaceListe

    End Function

    ''' <summary>
    ''' Collects the straight lines next to the end to be trimmed and returns up to four points in
    ''' pVertexes, with pLinienCount lines between them. The first segment starting at a marked
    ''' knot, or the last segment if none is marked, is used. In marking mode the end nearer to the
    ''' click sets the direction and stores it in _TrimmenNachVorn; otherwise the stored direction
    ''' is used. From there up to four knots are walked. Returns False only when no segment exists.
    ''' </summary>
    Public Function TrimmenMarkieren(ByVal pKlickX As Single, ByVal pKlickY As Single, ByVal pMinlength As Single, ByVal pUntereKante As Boolean, ByRef pVertexes As AS_BisetKnot(), ByVal pIsMarkieren As Boolean, ByRef pLinienCount As Integer) As Boolean

        Dim intI As Integer
        Dim intVanfang As Integer
        Dim intVende As Integer
        Dim intVendeFix As Integer
        Dim intCountVector As Integer
        Dim Knot As AS_BisetKnot
        Dim IntervallLength As Double
        Dim KnotNext As AS_BisetKnot
        Dim linienCount As Integer

        For linienCount = 0 To 3
            pVertexes(linienCount) = New AS_BisetKnot
        Next

        intVendeFix = _Knots.Count - 1

        Dim vorwarts As Boolean = True

        intVanfang = 0
        intCountVector = 0

        Dim isMarkiertesKnot As Boolean = False
        Dim ersterKnotMarkiert As Boolean = False
        Dim vertexLaenge As Double = 0
        Dim minVertexLaenge As Double = 0

        intVendeFix = _Knots.Count - 1

        ' An open path has one segment fewer, so its last segment starts at Count-2.
        If Not _IsClosed Then
            intVendeFix = _Knots.Count - 2
        End If

        For intI = intVanfang To intVendeFix

            Knot = _Knots.Item(intI)


            ' Only the first matching segment is used, since every path through the block below
            ' returns.
            If (Knot.IsMarkiert OrElse intI = intVendeFix) Then


                KnotNext = _Knots.Item(NextKnot(intI))


                If pIsMarkieren Then
                    If Mathe.Distance(Knot.X, Knot.Y, pKlickX, pKlickY) < Mathe.Distance(KnotNext.X, KnotNext.Y, pKlickX, pKlickY) Then

                        vorwarts = False
                        _TrimmenNachVorn = False
                    Else
                        vorwarts = True
                        _TrimmenNachVorn = True
                    End If
                Else
                    If Not _TrimmenNachVorn Then
                        vorwarts = False
                    Else
                        vorwarts = True
                    End If

                End If

                ' Backward: slot 0 holds the segment's far knot and the other slots start at its
                ' near knot, so slot 0 to slot 1 always points toward the end being walked.
                If Not vorwarts Then
                    vorwarts = False
                    intVanfang = intI

                    pVertexes(0).X = KnotNext.X
                    pVertexes(0).Y = KnotNext.Y
                    pVertexes(1).X = Knot.X
                    pVertexes(1).Y = Knot.Y

                    pVertexes(2).X = Knot.X
                    pVertexes(2).Y = Knot.Y
                    pVertexes(3).X = Knot.X
                    pVertexes(3).Y = Knot.Y

                Else
                    vorwarts = True
                    intVanfang = NextKnot(intI)

                    pVertexes(0).X = Knot.X
                    pVertexes(0).Y = Knot.Y
                    pVertexes(1).X = KnotNext.X
                    pVertexes(1).Y = KnotNext.Y
                    pVertexes(2).X = KnotNext.X
                    pVertexes(2).Y = KnotNext.Y
                    pVertexes(3).X = KnotNext.X
                    pVertexes(3).Y = KnotNext.Y
                End If

                ' In non-marking mode Kenn and Neigung are reused to carry knot indexes back to
                ' Trimmen, which moves or deletes those knots.
                If Not pIsMarkieren Then

                    For linienCount = 1 To 2
                        pVertexes(linienCount).X_Prev = pVertexes(linienCount).X
                        pVertexes(linienCount).Y_Prev = pVertexes(linienCount).Y
                        pVertexes(linienCount).X_Next = pVertexes(linienCount).X
                        pVertexes(linienCount).Y_Next = pVertexes(linienCount).Y
                        pVertexes(linienCount).Kenn = intVanfang
                        pVertexes(linienCount).Neigung = intVanfang
                    Next
                End If

                pLinienCount = 1
                intVende = intVanfang
                linienCount = 2

                ' Each step moves intVanfang one knot further in the chosen direction and looks at
                ' the step from Knot to KnotNext; reaching an open path's end returns True with
                ' whatever has been collected.
                For intCountVector = 0 To 3

                    Knot = _Knots.Item(intVende)
                    If vorwarts Then
                        If Not _IsClosed Then
                            If intVanfang < _Knots.Count - 1 Then
                                intVanfang += 1
                            Else
                                Return True
                            End If
                        Else
                            intVanfang = NextKnot(intVanfang)
                        End If
                    Else

                        If Not _IsClosed Then
                            If intVanfang > 0 Then
                                intVanfang -= 1
                            Else
                                Return True
                            End If

                        Else
                            intVanfang = PrevKnot(intVanfang)
                        End If
                    End If

                    KnotNext = _Knots.Item(intVanfang)

                    isMarkiertesKnot = False
                    ' A step shorter than pMinlength is skipped only when the step before it was
                    ' not skipped, so two short steps in a row are not both bridged.
                    If Not ersterKnotMarkiert AndAlso Mathe.Distance(Knot.X, Knot.Y, KnotNext.X, KnotNext.Y) < pMinlength Then
                        isMarkiertesKnot = True
                        ersterKnotMarkiert = True
                    End If
                    If Not isMarkiertesKnot Then

                        If ersterKnotMarkiert Then
                            ersterKnotMarkiert = False
                            Dim istUntereKante As Boolean = False
                            Dim xKreuzPunkt As Double
                            Dim yKreuzPunkt As Double

                            ' When Mathe.IsStetig and Mathe.KreuzungsLinie2d both return 0, the
                            ' intersection replaces the previous point; its old position goes into
                            ' the previous handle, the bridged knot into the next handle, and that
                            ' knot's index into Neigung.
                            If Mathe.IsStetig(pVertexes(linienCount - 2).X, pVertexes(linienCount - 2).Y, pVertexes(linienCount - 1).X, pVertexes(linienCount - 1).Y, Knot.X, Knot.Y, KnotNext.X, KnotNext.Y) = 0 Then
                                If Mathe.KreuzungsLinie2d(pVertexes(linienCount - 2).X, pVertexes(linienCount - 2).Y, pVertexes(linienCount - 1).X, pVertexes(linienCount - 1).Y, Knot.X, Knot.Y, KnotNext.X, KnotNext.Y, xKreuzPunkt, yKreuzPunkt, 0, 0, 0, 0, False) = 0 Then
                                    If Not pIsMarkieren Then
                                        pVertexes(linienCount - 1).X_Prev = pVertexes(linienCount - 1).X
                                        pVertexes(linienCount - 1).Y_Prev = pVertexes(linienCount - 1).Y
                                        pVertexes(linienCount - 1).X_Next = Knot.X
                                        pVertexes(linienCount - 1).Y_Next = Knot.Y
                                        pVertexes(linienCount - 1).Neigung = intVende
                                    End If
                                    pVertexes(linienCount - 1).X = xKreuzPunkt
                                    pVertexes(linienCount - 1).Y = yKreuzPunkt
                                    istUntereKante = True
                                End If
                            End If


                            ' Without an intersection the chain ends at the short step: the
                            ' current knot closes the last line and True is returned.
                            If Not istUntereKante Then
                                pVertexes(linienCount).X = Knot.X
                                pVertexes(linienCount).Y = Knot.Y

                                If linienCount = 2 Then

                                    pLinienCount = 2
                                    pVertexes(linienCount + 1).X = KnotNext.X
                                    pVertexes(linienCount + 1).Y = KnotNext.Y

                                    If Not pIsMarkieren Then
                                        pVertexes(linienCount).X_Prev = pVertexes(linienCount).X
                                        pVertexes(linienCount).Y_Prev = pVertexes(linienCount).Y

                                        pVertexes(linienCount).X_Next = pVertexes(linienCount).X
                                        pVertexes(linienCount).Y_Next = pVertexes(linienCount).Y

                                    End If

                                ElseIf linienCount = 3 Then
                                    pLinienCount = 3

                                End If
                                Return True
                            End If
                        End If

                        ' A normal step extends the chain: filling slot 2 also fills slot 3 and
                        ' records the knot index, and filling slot 3 completes the third line and
                        ' ends the walk.
                        pVertexes(linienCount).X = KnotNext.X
                        pVertexes(linienCount).Y = KnotNext.Y
                        If linienCount = 2 Then


                            pLinienCount = 2
                            pVertexes(linienCount + 1).X = KnotNext.X
                            pVertexes(linienCount + 1).Y = KnotNext.Y

                            If Not pIsMarkieren Then

                                pVertexes(linienCount).X_Prev = KnotNext.X
                                pVertexes(linienCount).Y_Prev = KnotNext.Y

                                pVertexes(linienCount).X_Next = KnotNext.X
                                pVertexes(linienCount).Y_Next = KnotNext.Y
                                pVertexes(linienCount).Kenn = intVanfang

                                pVertexes(linienCount).Neigung = intVanfang


                            End If
                        ElseIf linienCount = 3 Then
                            pLinienCount = 3


                        End If
                        If linienCount = 3 Then
                            Return True
                        End If
                        linienCount += 1

                    End If
                    intVende = intVanfang

                Next

                Return True


            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' Moves or trims the lines found by a non-marking TrimmenMarkieren and writes the result back
    ''' into the knots. pType 0 shifts the inner points by pMoveX/pMoveY; any other value cuts the
    ''' lines at the target line through (pPointX, pPointY) with direction (pZielNvX, pZielNvY).
    ''' LinieLength decides which variant keeps every line pointing forward, giving linienCount 0, 1
    ''' or 2, while -1 leaves the knots untouched and returns False. Knots made redundant are
    ''' deleted without re-tessellation; the return value is boxed as Object.
    ''' </summary>
    Public Function Trimmen(ByVal pMinlength As Single, ByVal pUntereKante As Boolean, ByVal pType As Integer, ByVal pMoveX As Single, ByVal pMoveY As Single, ByVal pPointX As Single, ByVal pPointY As Single, ByVal pZielNvX As Single, ByVal pZielNvY As Single, ByRef pNeigungsVektor As AS_Vector2d)

        Dim index As Integer = 0
        Dim VertexesTemp(4) As AS_BisetKnot
        Dim lLinienCount As Integer = 0
        Dim xs As Double
        Dim ys As Double
        Dim l As Double
        Dim i As Integer
        Dim i1 As Integer
        Dim linienCount As Integer
        Dim x As Double
        Dim y As Double
        Dim knot As AS_BisetKnot
        Dim intV As Integer
        Dim intA As Integer
        Dim isEcken As Boolean
        Dim intKnotMax As Integer
        Dim knotIndex As Integer
        Dim zielVertex As Integer
        Dim x_minus As Double
        Dim y_minus As Double
        Dim x_plus As Double
        Dim y_plus As Double
        Dim i_neig As Integer
        Dim vorwarts As Boolean
        ' The zero vector means no slope was found, which the final check relies on.
        pNeigungsVektor = New AS_Vector2d(0.0#, 0.0#)

        If TrimmenMarkieren(0, 0, pMinlength, pUntereKante, VertexesTemp, False, lLinienCount) Then

            ' Unit direction and length of each line are stored on its starting point; with fewer
            ' lines the later Mathe.VektorLaengs2d calls are skipped.
            If Mathe.VektorLaengs2d(VertexesTemp(0).X, VertexesTemp(0).Y, VertexesTemp(1).X, VertexesTemp(1).Y, xs, ys, l) Then

                VertexesTemp(0).nvX = xs
                VertexesTemp(0).nvY = ys
                VertexesTemp(0).Laenge = l
                If lLinienCount < 2 OrElse Mathe.VektorLaengs2d(VertexesTemp(1).X, VertexesTemp(1).Y, VertexesTemp(2).X, VertexesTemp(2).Y, xs, ys, l) Then
                    VertexesTemp(1).nvX = xs
                    VertexesTemp(1).nvY = ys
                    VertexesTemp(1).Laenge = l

                    If lLinienCount < 3 OrElse Mathe.VektorLaengs2d(VertexesTemp(2).X, VertexesTemp(2).Y, VertexesTemp(3).X, VertexesTemp(3).Y, xs, ys, l) Then
                        VertexesTemp(2).nvX = xs
                        VertexesTemp(2).nvY = ys
                        VertexesTemp(2).Laenge = l

                        linienCount = -1

                        ' Move: with one line only its end point moves; with two both inner points
                        ' move; with three the second inner point is placed where the moved first
                        ' line meets the third line's direction, keeping its handle offsets.
                        If pType = 0 Then
                            VertexesTemp(1).X += pMoveX
                            VertexesTemp(1).Y += pMoveY
                            VertexesTemp(1).X_Prev += pMoveX
                            VertexesTemp(1).Y_Prev += pMoveY
                            VertexesTemp(1).X_Next += pMoveX
                            VertexesTemp(1).Y_Next += pMoveY
                            If lLinienCount < 2 Then
                                If LinieLength(0, 0, False, VertexesTemp) Then
                                    linienCount = 1
                                End If
                            ElseIf lLinienCount < 3 Then
                                VertexesTemp(2).X += pMoveX
                                VertexesTemp(2).Y += pMoveY
                                VertexesTemp(2).X_Prev += pMoveX
                                VertexesTemp(2).Y_Prev += pMoveY
                                VertexesTemp(2).X_Next += pMoveX
                                VertexesTemp(2).Y_Next += pMoveY
                                If LinieLength(-1, 0, True, VertexesTemp) Then
                                    linienCount = 0
                                End If
                            Else
                                If Mathe.KreuzungsPunkt2d(VertexesTemp(1).X, VertexesTemp(1).Y, VertexesTemp(1).nvX, VertexesTemp(1).nvY, VertexesTemp(2).X, VertexesTemp(2).Y, VertexesTemp(2).nvX, VertexesTemp(2).nvY, x, y) Then
                                    x_minus = VertexesTemp(2).X - VertexesTemp(2).X_Prev
                                    y_minus = VertexesTemp(2).Y - VertexesTemp(2).Y_Prev
                                    x_plus = VertexesTemp(2).X - VertexesTemp(2).X_Next

                                    y_plus = VertexesTemp(2).Y - VertexesTemp(2).Y_Next
                                    VertexesTemp(2).X = x
                                    VertexesTemp(2).Y = y
                                    VertexesTemp(2).X_Prev = x - x_minus
                                    VertexesTemp(2).Y_Prev = y - y_minus
                                    VertexesTemp(2).X_Next = x - x_plus
                                    VertexesTemp(2).Y_Next = y - y_plus


                                    ' For three lines the first acceptable case wins: lines kept
                                    ' with corner handles (0), without them (1), or, when the
                                    ' middle line would flip, both inner points collapsed onto the
                                    ' intersection of the outer lines (2).
                                    If LinieLength(-1, -1, True, VertexesTemp) Then

                                        linienCount = 0

                                    ElseIf LinieLength(-1, -1, False, VertexesTemp) Then

                                        linienCount = 1

                                    ElseIf Mathe.KreuzungsPunkt2d(VertexesTemp(0).X, VertexesTemp(0).Y, VertexesTemp(0).nvX, VertexesTemp(0).nvY, VertexesTemp(3).X, VertexesTemp(3).Y, VertexesTemp(2).nvX, VertexesTemp(2).nvY, x, y) Then

                                        For i = 1 To 2
                                            VertexesTemp(i).X = x
                                            VertexesTemp(i).Y = y
                                        Next
                                        If LinieLength(0, -1, False, VertexesTemp) Then

                                            linienCount = 2


                                        End If

                                    End If

                                End If
                            End If

                        Else

                            If Mathe.KreuzungsPunkt2d(VertexesTemp(0).X, VertexesTemp(0).Y, VertexesTemp(0).nvX, VertexesTemp(0).nvY, pPointX, pPointY, pZielNvX, pZielNvY, x, y) Then
                                VertexesTemp(1).X = x
                                VertexesTemp(1).Y = y

                                If lLinienCount < 2 Then

                                    If LinieLength(0, 0, False, VertexesTemp) Then
                                        linienCount = 1

                                    End If

                                ElseIf lLinienCount < 3 Then
                                    If Mathe.KreuzungsPunkt2d(VertexesTemp(2).X, VertexesTemp(2).Y, VertexesTemp(0).nvX, VertexesTemp(0).nvY, pPointX, pPointY, pZielNvX, pZielNvY, x, y) Then

                                        VertexesTemp(2).X = x
                                        VertexesTemp(2).Y = y

                                        If LinieLength(-1, 0, False, VertexesTemp) Then
                                            linienCount = 1

                                        End If
                                    End If


                                Else

                                    If Mathe.KreuzungsPunkt2d(VertexesTemp(3).X, VertexesTemp(3).Y, VertexesTemp(2).nvX, VertexesTemp(2).nvY, pPointX, pPointY, pZielNvX, pZielNvY, x, y) Then
                                        VertexesTemp(2).X = x
                                        VertexesTemp(2).Y = y

                                        If Mathe.VektorLaengs2d(VertexesTemp(1).X, VertexesTemp(1).Y, VertexesTemp(2).X, VertexesTemp(2).Y, VertexesTemp(1).nvX, VertexesTemp(1).nvY) Then

                                        End If

                                        If LinieLength(-1, -1, False, VertexesTemp) Then
                                            linienCount = 1

                                        ElseIf Mathe.KreuzungsPunkt2d(VertexesTemp(0).X, VertexesTemp(0).Y, VertexesTemp(0).nvX, VertexesTemp(0).nvY, VertexesTemp(3).X, VertexesTemp(3).Y, VertexesTemp(2).nvX, VertexesTemp(2).nvY, x, y) Then
                                            For i = 1 To 2
                                                VertexesTemp(i).X = x
                                                VertexesTemp(i).Y = y
                                            Next
                                            If LinieLength(0, -1, False, VertexesTemp) Then
                                                linienCount = 2


                                            End If

                                        End If


                                    End If

                                End If
                            End If
                        End If
                        If linienCount > -1 Then

                            intV = 0
                            intA = 0
                            i1 = 0
                            x = 0
                            y = 0
                            l = 0
                            knotIndex = 0
                            vorwarts = False

                            ' All marks are cleared, so only knots chosen below end up deleted.
                            For knotIndex = 0 To _Knots.Count - 1
                                knot = _Knots.Item(knotIndex)
                                knot.IsMarkiert = False
                            Next

                            Select Case linienCount
                                ' Case 2: intA keeps counting across both temporary points, so
                                ' only the very first valid index receives the collapsed point as
                                ' a Knick_Point and every other different index is marked for
                                ' deletion.
                                Case 2

                                    For linienCount = 1 To 2
                                        For i1 = 1 To 2
                                            If (i1 = 1) Then
                                                intV = VertexesTemp(linienCount).Kenn
                                            Else
                                                intV = VertexesTemp(linienCount).Neigung
                                            End If

                                            If intV > -1 AndAlso intV < _Knots.Count Then
                                                intA = intA + 1

                                                If intA = 1 Then
                                                    zielVertex = intV
                                                    knot = _Knots.Item(intV)
                                                    knot.X = VertexesTemp(linienCount).X
                                                    knot.Y = VertexesTemp(linienCount).Y
                                                    knot.X_Prev = VertexesTemp(linienCount).X
                                                    knot.Y_Prev = VertexesTemp(linienCount).Y
                                                    knot.X_Next = VertexesTemp(linienCount).X
                                                    knot.Y_Next = VertexesTemp(linienCount).Y
                                                    knot.Type = AS_BisetKnot.AS_BisetKnotType.Knick_Point
                                                Else
                                                    If zielVertex <> intV Then
                                                        knot = _Knots.Item(intV)
                                                        knot.IsMarkiert = True
                                                        vorwarts = True
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Next

                                ' Case 1: for each temporary point its first valid index takes the
                                ' new position as a Knick_Point and a different second index is
                                ' marked. With pType 1 the direction from point 1 to point 2
                                ' becomes pNeigungsVektor, negated when trimming backward, and
                                ' i_neig remembers the knot it belongs to.
                                Case 1

                                    l = 0
                                    For linienCount = 1 To 2
                                        intA = 0
                                        For i1 = 1 To 2
                                            If (i1 = 1) Then
                                                intV = VertexesTemp(linienCount).Kenn
                                            Else
                                                intV = VertexesTemp(linienCount).Neigung
                                            End If

                                            If intV > -1 AndAlso intV < _Knots.Count Then
                                                intA = intA + 1

                                                If intA = 1 Then
                                                    zielVertex = intV
                                                    knot = _Knots.Item(intV)
                                                    knot.X = VertexesTemp(linienCount).X
                                                    knot.Y = VertexesTemp(linienCount).Y
                                                    knot.X_Prev = VertexesTemp(linienCount).X
                                                    knot.Y_Prev = VertexesTemp(linienCount).Y
                                                    knot.X_Next = VertexesTemp(linienCount).X
                                                    knot.Y_Next = VertexesTemp(linienCount).Y
                                                    knot.Type = AS_BisetKnot.AS_BisetKnotType.Knick_Point
                                                    If pType = 1 AndAlso Mathe.VektorLaengs2d(VertexesTemp(1).X, VertexesTemp(1).Y, VertexesTemp(2).X, VertexesTemp(2).Y, xs, ys) Then
                                                        If _TrimmenNachVorn Then
                                                            If linienCount = 1 Then
                                                                pNeigungsVektor = New AS_Vector2d(xs, ys)
                                                                i_neig = intV
                                                            End If
                                                        Else
                                                            If linienCount = 2 Then
                                                                pNeigungsVektor = New AS_Vector2d(-xs, -ys)
                                                                i_neig = intV

                                                            End If
                                                        End If
                                                    End If


                                                Else
                                                    If zielVertex <> intV Then
                                                        knot = _Knots.Item(intV)
                                                        knot.IsMarkiert = True
                                                        vorwarts = True
                                                    End If
                                                End If
                                            End If
                                        Next

                                        If lLinienCount < 2 Then
                                            Exit For
                                        End If
                                    Next

                                ' Case 0: knots move with their handle offsets preserved, the
                                ' first index to the point stored in X_Prev/Y_Prev and a different
                                ' second index to the point in X_Next/Y_Next.
                                Case 0
                                    For linienCount = 1 To 2
                                        intA = 0
                                        For i1 = 1 To 2
                                            If (i1 = 1) Then
                                                intV = VertexesTemp(linienCount).Kenn
                                            Else
                                                intV = VertexesTemp(linienCount).Neigung
                                            End If

                                            If intV > -1 AndAlso intV < _Knots.Count Then
                                                intA = intA + 1

                                                If intA = 1 Then
                                                    zielVertex = intV
                                                    knot = _Knots.Item(intV)
                                                    x = knot.X - knot.X_Prev
                                                    y = knot.Y - knot.Y_Prev
                                                    l = knot.X - knot.X_Next
                                                    x_plus = knot.Y - knot.Y_Next
                                                    knot.X = VertexesTemp(linienCount).X_Prev
                                                    knot.Y = VertexesTemp(linienCount).Y_Prev
                                                    knot.X_Prev = knot.X - x
                                                    knot.Y_Prev = knot.Y - y
                                                    knot.X_Next = knot.X - l
                                                    knot.Y_Next = knot.Y - x_plus

                                                Else
                                                    If zielVertex <> intV Then
                                                        knot = _Knots.Item(intV)
                                                        x = knot.X - knot.X_Prev
                                                        y = knot.Y - knot.Y_Prev
                                                        l = knot.X - knot.X_Next
                                                        x_plus = knot.Y - knot.Y_Next
                                                        knot.X = VertexesTemp(linienCount).X_Next
                                                        knot.Y = VertexesTemp(linienCount).Y_Next
                                                        knot.X_Prev = knot.X - x
                                                        knot.Y_Prev = knot.Y - y
                                                        knot.X_Next = knot.X - l
                                                        knot.Y_Next = knot.Y - x_plus
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Next
                            End Select

                            ' DeleteMarkierte(False) removes the marked knots without recomputing
                            ' handles or re-tessellating.
                            If (vorwarts) Then
                                DeleteMarkierte(False)
                            End If

                            ' When a slope vector was found, only its knot stays marked, so the
                            ' caller can apply pNeigungsVektor to it.
                            If Mathe.Distance(0.0#, 0.0, pNeigungsVektor.X, pNeigungsVektor.Y) > AS_Static.IdentischToleranz Then
                                For isMarkiert = 0 To _Knots.Count - 1
                                    knot = _Knots.Item(isMarkiert)
                                    If isMarkiert = i_neig Then
                                        knot.IsMarkiert = True
                                    Else
                                        knot.IsMarkiert = False
                                    End If
                                Next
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
    ''' Checks that the temporary lines keep a positive length, using signed distances from
    ''' Mathe.TransformBy along each line's direction. Without pMitEcklinien the handles of points 1
    ''' and 2 are collapsed onto the points first; arrays are reference types, so the caller sees
    ''' this change. pWithLine1 and pWithLine2 are Integers used with bitwise Not: 0 skips the check
    ''' for that line and -1 enforces it, while 1 also skips because Not 1 is -2.
    ''' </summary>
    Private Function LinieLength(ByVal pWithLine1 As Integer, ByVal pWithLine2 As Integer, ByVal pMitEcklinien As Boolean, ByVal pVertexes As AS_BisetKnot()) As Boolean
        Dim i As Integer
        Dim l2 As Double
        If Not pMitEcklinien Then
            For i = 1 To 2
                pVertexes(i).X_Prev = pVertexes(i).X
                pVertexes(i).Y_Prev = pVertexes(i).Y
                pVertexes(i).X_Next = pVertexes(i).X
                pVertexes(i).Y_Next = pVertexes(i).Y
            Next
        End If
        Dim l1 As Double = 0
        l2 = Mathe.TransformBy(pVertexes(0).X, pVertexes(0).Y, pVertexes(0).nvX, pVertexes(0).nvY, pVertexes(1).X_Prev, pVertexes(1).Y_Prev)

        If l1 < l2 - AS_Static.IdentischToleranz Then
            l1 = Mathe.TransformBy(pVertexes(1).X, pVertexes(1).Y, pVertexes(1).nvX, pVertexes(1).nvY, pVertexes(1).X_Next, pVertexes(1).Y_Next)
            l2 = Mathe.TransformBy(pVertexes(1).X, pVertexes(1).Y, pVertexes(1).nvX, pVertexes(1).nvY, pVertexes(2).X_Prev, pVertexes(2).Y_Prev)
            If Not pWithLine1 OrElse l1 < l2 - AS_Static.IdentischToleranz Then
                l1 = Mathe.TransformBy(pVertexes(3).X, pVertexes(3).Y, pVertexes(2).nvX, pVertexes(2).nvY, pVertexes(2).X_Next, pVertexes(2).Y_Next)
                l2 = 0
                If Not pWithLine2 OrElse l1 < l2 - AS_Static.IdentischToleranz Then

                    Return True
                End If
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Returns one AS_RundungsLinie per segment, holding that segment's flattened points in the
    ''' start knot's color and carrying the start knot's Neigung. At least three tessellated points
    ''' are needed; otherwise the list is empty.
    ''' </summary>
    Public Function GetRundungslinien() As ArrayList
        Dim intI As Integer
        Dim intVanfang As Integer
        Dim intVende As Integer
        Dim Knot As AS_BisetKnot
        Dim KnotNext As AS_BisetKnot
        Dim Pts As AS_Vertex2d

        Dim PListe As ArrayList = New ArrayList
        If _Polyline Is Nothing OrElse _Polyline.Count < 3 Then
            Return PListe
        End If

        Dim Polylinie As ArrayList
        Dim XVanfang, XVende, YVanAfang, YVende As Double

        intVanfang = 0

        intVende = _Knots.Count - 2
        If _IsClosed Then
            intVende = _Knots.Count - 1
        End If


        For intI = 0 To intVende
            Knot = _Knots.Item(intI)
            KnotNext = _Knots.Item(NextKnot(intI))


            YVanAfang = Knot.Y
            XVanfang = Knot.X
            YVende = Knot.Y_Next
            XVende = Knot.X_Next

            Dim x2 As Double = KnotNext.X_Prev
            Dim y2 As Double = KnotNext.Y_Prev
            Dim x1 As Double = KnotNext.X
            Dim y1 As Double = KnotNext.Y


            Polylinie = AS_Bezierlinie.GetPolyline(XVanfang, YVanAfang, XVende, YVende, x2, y2, x1, y1, True)

            Dim rl As AS_RundungsLinie
            Dim plBez As New AS_Polyline

            For j As Integer = 0 To Polylinie.Count - 1
                Pts = Polylinie.Item(j)

                Dim v As New AS_Vertex2d(Pts.X, Pts.Y)
                v.Color = Knot.Color
                plBez.Add(v)
            Next
            rl = New AS_RundungsLinie(plBez, 0, 0, 0)
            rl.Neigung = Knot.Neigung
            PListe.Add(rl)

        Next


        Return PListe

    End Function

    ''' <summary>
    ''' Cuts the closed outline along the polyline in pExportVertexes and keeps one piece, the
    ''' smaller with pKleineFlaeche and otherwise the larger. The cut is located on an outline made
    ''' of the knot positions only. Results: 0 cut done and _Knots replaced; -1 not closed, fewer
    ''' than three knots or fewer than two cut points; -3 the last two cut points coincide; -2 a
    ''' two-point cut touching the outline nowhere; 1 or 2 a cut that touches the outline with only
    ''' one end or cannot be placed. The tessellation is not refreshed.
    ''' </summary>
    Public Function Schneiden(ByVal pKleineFlaeche As Boolean, ByRef pExportVertexes As AS_Panel.AS_ExportVertex()) As Integer


        If _Knots.Count > 2 AndAlso _IsClosed AndAlso Not pExportVertexes Is Nothing AndAlso pExportVertexes.Length > 1 Then


            Dim leftBreak As Integer = 1

            Dim exportlength As Integer = pExportVertexes.Length


            Dim x As Double = 0
            Dim y As Double = 0
            If exportlength > 1 Then

                If Mathe.Distance(pExportVertexes(exportlength - 2).X, pExportVertexes(exportlength - 2).Y, pExportVertexes(exportlength - 1).X, pExportVertexes(exportlength - 1).Y) < AS_Static.IdentischToleranz Then
                    Return -3
                End If
                Dim clippPolyline As New AS_Polyline

                Dim knot As AS_BisetKnot
                Dim i As Integer
                For i = 0 To _Knots.Count - 1
                    knot = _Knots.Item(i)
                    clippPolyline.Add(New AS_Vertex2d(knot.X, knot.Y))

                Next
                clippPolyline.Close()

                Dim knotenAufkante As Boolean = False
                Dim nullAufkante As Boolean = False
                ' A two-point cut must touch the outline at both ends to go on; 1 reports only the
                ' first end on it, 2 only the second.
                If exportlength = 2 Then
                    If clippPolyline.PunktIsAufLinie(New AS_Point2d(pExportVertexes(0).X, pExportVertexes(0).Y), AS_Static.IdentischToleranz) Then
                        knotenAufkante = True
                    End If
                    If clippPolyline.PunktIsAufLinie(New AS_Point2d(pExportVertexes(1).X, pExportVertexes(1).Y), AS_Static.IdentischToleranz) Then
                        nullAufkante = True
                    End If

                    If Not knotenAufkante AndAlso Not nullAufkante Then
                        Return -2
                    ElseIf knotenAufkante AndAlso nullAufkante Then

                    ElseIf knotenAufkante Then
                        Return 1
                    Else
                        Return 2

                    End If
                ElseIf clippPolyline.PunktIsAufLinie(New AS_Point2d(pExportVertexes(exportlength - 1).X, pExportVertexes(exportlength - 1).Y), AS_Static.IdentischToleranz) Then

                Else
                    ' A longer cut whose last point is off the outline returns 1.
                    Return 1
                End If

                Dim mPolylineRemovedInLine As New AS_Polyline
                Dim i1 As Integer = 0
                clippPolyline.CloneRemoveInLine(mPolylineRemovedInLine, AS_Static.IdentischToleranz)

                ' Leading cut segments that run along the outline are dropped, so the cut starts
                ' where it leaves the border.
                For i = 0 To exportlength - 2
                    If mPolylineRemovedInLine.IsAufRand(pExportVertexes(i).X, pExportVertexes(i).Y, pExportVertexes(i + 1).X, pExportVertexes(i + 1).Y, AS_Static.IdentischToleranz) Then
                        i1 = i + 1
                    Else
                        Exit For
                    End If
                Next

                Dim pExportVertexesLength As Integer = exportlength - i1
                If pExportVertexesLength > 1 Then
                    Dim pExportVertexesTemp(pExportVertexesLength - 1) As AS_Vector2d
                    For i = 0 To pExportVertexesLength - 1
                        pExportVertexesTemp(i) = New AS_Vector2d(pExportVertexes(i + i1).X, pExportVertexes(i + i1).Y)
                    Next

                    Dim l As Double = 0
                    Dim l1 As Double = 0
                    Dim p1 As Integer = 0
                    Dim p2 As Integer = 0
                    Dim x1 As Double = 0
                    Dim y1 As Double = 0
                    Dim p_x As Double = pExportVertexesTemp(0).X
                    Dim p1_x As Double = pExportVertexesTemp(pExportVertexesLength - 1).X
                    Dim p_y As Double = pExportVertexesTemp(0).Y
                    Dim p1_y As Double = pExportVertexesTemp(pExportVertexesLength - 1).Y


                    ' GetLengthByKoordinaten locates both cut ends on the outline as arc length
                    ' and segment index; positions at 0 or at the full length are both treated as
                    ' 0, the first knot.
                    If clippPolyline.GetLengthByKoordinaten(p_x, p_y, AS_Static.IdentischToleranz, l, p1, x1) AndAlso _
                        clippPolyline.GetLengthByKoordinaten(p1_x, p1_y, AS_Static.IdentischToleranz, l1, p2, y1) Then


                        If l > Lenght - AS_Static.IdentischToleranz OrElse l < AS_Static.IdentischToleranz Then
                            l = 0
                            p1 = 0
                        End If
                        If l1 > Lenght - AS_Static.IdentischToleranz OrElse l1 < AS_Static.IdentischToleranz Then
                            l1 = 0
                            p2 = 0
                        End If


                        ' Both ends at the same outline position cannot split the area.
                        If Math.Abs(l - l1) < AS_Static.IdentischToleranz Then
                            Return 1
                        End If

                        ' The cut is reversed when needed so its first point has the smaller arc
                        ' position, swapping the positions and segment indexes with it.
                        If l1 < l Then

                            Dim pExportVertexesTempNeu(pExportVertexesLength - 1) As AS_Vector2d
                            For i = 0 To pExportVertexesLength - 1
                                pExportVertexesTempNeu(i) = New AS_Vector2d(pExportVertexesTemp(pExportVertexesLength - 1 - i).X, pExportVertexesTemp(pExportVertexesLength - 1 - i).Y)
                            Next
                            For i = 0 To pExportVertexesLength - 1
                                pExportVertexesTemp(i) = pExportVertexesTempNeu(i)
                            Next
                            Mathe.Swap(l, l1)
                            Mathe.Swap(p1, p2)
                            Mathe.Swap(x1, y1)


                        End If

                        Dim leftLineStart As Integer = 0
                        Dim startPos As Double = 0
                        Dim isBeschnitten As Boolean = False


                        Dim polyRight As New AS_BisetPolyline
                        Dim polyLeft As New AS_BisetPolyline
                        Dim polyTemp As AS_BisetPolyline
                        Dim exportVertexIndex As Integer
                        Dim knotToLeftIndex As Integer
                        Dim knotToRight As AS_BisetKnot
                        Dim addKnot As AS_BisetKnot
                        Dim polyRightCount1 As Integer
                        ' Pass 0 builds one piece in the current direction; pass 1 reverses the
                        ' outline and builds the other piece the same way.
                        For exportVertexIndex = 0 To 1
                            If exportVertexIndex = 1 Then

                                ReversDirection()
                                ' Maps segment indexes to the reversed order: segment p, from knot
                                ' p to p+1, becomes segment PrevKnot(n-1-p). Example: with 5 knots
                                ' segment 1 becomes segment 2.
                                p1 = PrevKnot((_Knots.Count - 1) - p1)
                                p2 = PrevKnot((_Knots.Count - 1) - p2)
                            End If

                            If p1 >= 0 AndAlso p2 >= 0 AndAlso p1 < _Knots.Count AndAlso p2 < _Knots.Count Then

                                Dim knotToLeft As AS_BisetKnot = _Knots.Item(p1)
                                knotToRight = _Knots.Item(NextKnot(p1))

                                Dim knotToLeft1 As AS_BisetKnot = _Knots.Item(p2)
                                Dim knotToRight1 As AS_BisetKnot = _Knots.Item(NextKnot(p2))
                                leftLineStart = NextKnot(p2)

                                polyTemp = New AS_BisetPolyline()
                                Dim lk As AS_BisetKnot
                                isBeschnitten = False


                                For knotToLeftIndex = 0 To pExportVertexesLength - 1

                                    x = pExportVertexesTemp(knotToLeftIndex).X
                                    y = pExportVertexesTemp(knotToLeftIndex).Y
                                    ' The cut's first point takes Kenn and Color from the knot
                                    ' starting its outline segment and snaps to that knot or its
                                    ' successor within tolerance; snapping to the start knot sets
                                    ' isBeschnitten so that knot is not added twice.
                                    If knotToLeftIndex = 0 Then

                                        leftBreak = knotToLeft.Kenn
                                        polyRightCount1 = knotToLeft.Color
                                        startPos = 0
                                        If Mathe.Distance(x, y, knotToLeft.X, knotToLeft.Y) < AS_Static.IdentischToleranz Then

                                            x = knotToLeft.X
                                            y = knotToLeft.Y
                                            isBeschnitten = True

                                        End If
                                        If Mathe.Distance(x, y, knotToRight.X, knotToRight.Y) < AS_Static.IdentischToleranz Then
                                            x = knotToRight.X
                                            y = knotToRight.Y

                                        End If


                                    ElseIf knotToLeftIndex = pExportVertexesLength - 1 Then

                                        ' The cut's last point takes its values from the start of
                                        ' its outline segment, or from the next knot when it snaps
                                        ' to it, in which case the outline walk begins one knot
                                        ' later.
                                        leftBreak = knotToLeft1.Kenn
                                        polyRightCount1 = knotToLeft1.Color
                                        startPos = knotToLeft1.Neigung
                                        If Mathe.Distance(x, y, knotToLeft1.X, knotToLeft1.Y) < AS_Static.IdentischToleranz Then


                                            x = knotToLeft1.X
                                            y = knotToLeft1.Y
                                        End If
                                        If Mathe.Distance(x, y, knotToRight1.X, knotToRight1.Y) < AS_Static.IdentischToleranz Then
                                            leftBreak = knotToRight1.Kenn
                                            polyRightCount1 = knotToRight1.Color
                                            startPos = knotToRight1.Neigung
                                            x = knotToRight1.X
                                            y = knotToRight1.Y
                                            leftLineStart = NextKnot(leftLineStart)
                                        End If

                                    End If
                                    ' Cut points become Knick_Point corner knots with collapsed
                                    ' handles.
                                    lk = New AS_BisetKnot(x, y, x, y, x, y, leftBreak, polyRightCount1, True, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                    lk.Neigung = startPos
                                    polyTemp.Add(lk, False)


                                Next


                                ' In the reversed pass with both cut ends on the same segment no
                                ' outline knots are added, so that piece consists of the cut
                                ' points only.
                                If exportVertexIndex = 1 AndAlso p2 = p1 Then
                                Else

                                    ' The piece continues along the outline from after the cut's
                                    ' end around to p1, the segment where the cut begins.
                                    For addKnotIndex As Integer = 0 To _Knots.Count - 1
                                        knot = _Knots.Item(leftLineStart)

                                        addKnot = knot.Clone()
                                        If leftLineStart = p1 Then
                                            If Not isBeschnitten Then
                                                polyTemp.Add(addKnot, False)
                                            End If
                                            Exit For
                                        Else
                                            polyTemp.Add(addKnot, False)
                                        End If
                                        leftLineStart = NextKnot(leftLineStart)
                                    Next
                                End If

                                ' Each piece is closed and turned counter-clockwise so that their
                                ' areas compare as positive values.
                                If _IsClosed Then
                                    polyTemp.Close(False)
                                    If polyTemp.Area < 0 Then
                                        polyTemp.ReversDirection()
                                    End If
                                End If

                                If exportVertexIndex = 0 Then
                                    polyRight = polyTemp
                                Else
                                    polyLeft = polyTemp

                                End If
                            End If

                        Next
                        Dim neuer_Polyline As New AS_BisetPolyline
                        If (pKleineFlaeche AndAlso polyLeft.Area <= polyRight.Area) OrElse (Not pKleineFlaeche AndAlso polyLeft.Area > polyRight.Area) Then
                            neuer_Polyline = polyLeft
                        Else
                            neuer_Polyline = polyRight
                        End If

                        ' The chosen piece's knots replace the current ones through Add and the
                        ' path is closed again.
                        _Knots.Clear()
                        Dim kn As AS_BisetKnot
                        For pvi = 0 To neuer_Polyline.Count - 1
                            kn = neuer_Polyline.Knot(pvi)
                            Add(kn, False)

                        Next
                        If _IsClosed Then
                            Close(False)
                        End If


                        Return 0

                    End If
                End If

                Return 1

            End If

        End If
        Return -1


    End Function

    ''' <summary>
    ''' Sorts segments by the side of the bounding box they face. A segment counts when its chord is
    ''' longer than BearbeitungWaagrechtMinSeitenlength and, with pOnlyGerade, when it is straight.
    ''' Its chord midpoint, averaged for curved segments with the midpoint along the curve, is
    ''' passed relative to _MinX/_MinY to Mathe.PunktRechteckSeiteZuornden, whose codes 0 to 3 fill
    ''' left, bottom, right and top. The lists carry the result; the function value is never
    ''' assigned. IsGeradeLinie and the bounds come from the last Createpolyline.
    ''' </summary>
    Public Function GetStirnseiten(ByVal pOnlyGerade As Boolean, ByRef pLeft As ArrayList, ByRef pRight As ArrayList, ByRef pTop As ArrayList, ByRef pBottom As ArrayList) As Integer

        pLeft = New ArrayList
        pRight = New ArrayList
        pTop = New ArrayList
        pBottom = New ArrayList
        Dim knot As AS_BisetKnot
        Dim knotNext As AS_BisetKnot
        Dim knot_x As Double = 0.0
        Dim knot_y As Double = 0.0
        Dim xKante As Double = 0.0
        Dim yKante As Double = 0.0
        Dim leftLinks As Integer = 0

        Dim i As Integer
        Dim inEnd As Integer = 0

        inEnd = _Knots.Count - 2

        Dim knotRudung As Double
        If _IsClosed Then
            inEnd = _Knots.Count - 1

        End If
        Dim polylinerundung As AS_Polyline

        Dim kr As Double
        Dim kr_x As Double
        Dim kr_y As Double
        Dim krindex As Integer

        Dim kx As Double
        Dim ky As Double


        For i = 0 To inEnd
            knot = _Knots.Item(i)
            knotNext = _Knots.Item(NextKnot(i))
            If Mathe.Distance(knot.X, knot.Y, knotNext.X, knotNext.Y) > AS_Static.BearbeitungWaagrechtMinSeitenlength AndAlso (knot.IsGeradeLinie OrElse Not pOnlyGerade) Then

                ' Example: a straight segment from (0,0) to (10,0) is classified by its midpoint
                ' (5,0).
                knot_x = (knot.X + knotNext.X) / 2
                knot_y = (knot.Y + knotNext.Y) / 2

                If Not knot.IsGeradeLinie Then
                    polylinerundung = Nothing

                    If GetRundung(i, polylinerundung) Then
                        kr = 0
                        kr_x = 0
                        kr_y = 0
                        krindex = 0
                        kx = 0
                        ky = 0
                        If polylinerundung.GetByLenght(polylinerundung.Lenght / 2, kr_x, kr_y, krindex, kx, ky) Then
                            knot_x = (knot_x + kr_x) / 2
                            knot_y = (knot_y + kr_y) / 2


                        End If

                    End If

                End If
                leftLinks = Mathe.PunktRechteckSeiteZuornden(_MaxX - _MinX, _MaxY - _MinY, New AS_Point2d(knot_x - _MinX, knot_y - _MinY))


                Select Case leftLinks
                    Case 1
                        pBottom.Add(i)
                    Case 2
                        pRight.Add(i)
                    Case 3
                        pTop.Add(i)
                    Case 0
                        pLeft.Add(i)
                End Select
            End If
        Next
    End Function


    ''' <summary>
    ''' Returns indexes of straight segments longer than BearbeitungWaagrechtMinSeitenlength whose
    ''' left normal (-nvY, nvX) matches pBohrRichtung within MatheParallelToleranz.
    ''' </summary>
    Public Function GetStirnseiten(ByVal pBohrRichtung As AS_Vector2d) As ArrayList
        Dim inEnd As Integer
        Dim knot As AS_BisetKnot
        Dim knotNext As AS_BisetKnot
        Dim i As Integer
        Dim alleStirnseiten As New ArrayList
        inEnd = 0
        i = 0

        inEnd = _Knots.Count - 2

        If _IsClosed Then
            inEnd = _Knots.Count - 1
        End If
        For i = 0 To inEnd
            knot = _Knots.Item(i)
            knotNext = _Knots.Item(NextKnot(i))
            If knot.IsGeradeLinie AndAlso Mathe.Distance(knot.X, knot.Y, knotNext.X, knotNext.Y) > AS_Static.BearbeitungWaagrechtMinSeitenlength Then

                If Mathe.IsVektorIdent(pBohrRichtung, New AS_Vector2d(-knot.nvY, knot.nvX), AS_Static.MatheParallelToleranz) Then
                    alleStirnseiten.Add(i)
                End If
            End If

        Next
        Return alleStirnseiten
    End Function

    ''' <summary>
    ''' Outlines a band around an open tessellated path: the right offset line in path order
    ''' followed by the left offset line reversed, so the points form one ring. SetOffset stores the
    ''' offset on _Polyline before each CreateParallele, so the two calls must stay in this order
    ''' and _Polyline keeps pOffsetLeft afterwards. Closed paths and paths with fewer than two
    ''' points return an empty list.
    ''' </summary>
    Public Function CreateOffsetLine(ByVal pOffsetRight As Double, ByVal pOffsetLeft As Double) As ArrayList
        Dim pointListe As New ArrayList
        If _Polyline.Count > 1 AndAlso Not _Polyline.IsClosed Then
            Dim maxPol2 As Integer

            Dim polRight1 As AS_Polyline
            Dim polLeft1 As AS_Polyline
            Dim polLine As AS_Vertex2d
            Dim punkt As AS_Point2d
            Dim N As Integer
            Dim LineIndex As Integer

            maxPol2 = _Polyline.Count - 1
            polRight1 = New AS_Polyline
            polLeft1 = New AS_Polyline
            _Polyline.SetOffset(pOffsetRight)
            If _Polyline.CreateParallele(polRight1) Then

                _Polyline.SetOffset(pOffsetLeft)
                If _Polyline.CreateParallele(polLeft1) Then

                    For LineIndex = 0 To polRight1.Count - 1
                        polLine = polRight1.Vertex(LineIndex)
                        punkt = New AS_Point2d(polLine.X, polLine.Y)
                        pointListe.Add(punkt)
                    Next
                    For LineIndex = polLeft1.Count - 1 To 0 Step -1
                        polLine = polLeft1.Vertex(LineIndex)
                        punkt = New AS_Point2d(polLine.X, polLine.Y)
                        pointListe.Add(punkt)
                    Next
                End If
            End If
        End If
        Return pointListe
    End Function


    ''' <summary>
    ''' Builds an end symbol at both ends of an open path, then the offset line traced forward and
    ''' back. For each end, px/py is the centre between the two offsets on the normal (veY, -veX),
    ''' followed by eight points: a bar across, two arrow strokes each returning to the centre, and
    ''' a stem. Example: start (0,0), direction (1,0), right 2 and left -2 give (0,-2), (0,2),
    ''' (0,0), (2,2), (0,0), (2,-2), (0,0), (-4,0).
    ''' </summary>
    Public Function CreateOffsetSymbolLine(ByVal pOffset As Double, ByVal pOffsetRight As Double, ByVal pOffsetLeft As Double) As ArrayList
        Dim pointListe As New ArrayList
        If _Polyline.Count > 1 AndAlso Not _Polyline.IsClosed Then
            Dim maxPol2 As Integer

            Dim polLine As AS_Vertex2d
            Dim punkt As AS_Point2d

            maxPol2 = _Polyline.Count - 1
            Dim polOffset As AS_Polyline = New AS_Polyline

            Dim vaX As Double
            Dim vaY As Double
            Dim veX As Double
            Dim veY As Double

            Dim px As Double
            Dim py As Double
            Dim xs As Double
            Dim ys As Double

            Dim pxn As Double
            Dim pyn As Double
            Dim xl As Double

            Dim index As Integer

            _Polyline.SetOffset(pOffset)
            If _Polyline.CreateParallele(polOffset) Then

                vaX = 0.0#
                vaY = 0.0#
                veX = 0.0#
                veY = 0.0#

                px = 0.0#
                py = 0.0#
                xs = 0.0#
                ys = 0.0#

                pxn = 0.0#
                pyn = 0.0#
                xl = 0.0#
                For index = 0 To 1
                    If index = 0 Then
                        _Polyline.GetStartPoint(vaX, vaY, veX, veY)
                        xs = veX
                        ys = veY
                    Else
                        ' At the end the stem direction is negated, so the stem runs along ve
                        ' there instead of against it.
                        _Polyline.GetEndPoint(vaX, vaY, veX, veY)
                        xs = -veX
                        ys = -veY
                    End If


                    px = vaX + (pOffsetRight + pOffsetLeft) / 2 * veY
                    py = vaY + (pOffsetRight + pOffsetLeft) / 2 * -veX

                    pointListe.Add(New AS_Point2d(px + ((pOffsetRight - pOffsetLeft) / 2) * veY, py + ((pOffsetRight - pOffsetLeft) / 2) * -veX))
                    pointListe.Add(New AS_Point2d(px + (pOffsetLeft - pOffsetRight) / 2 * veY, py + (pOffsetLeft - pOffsetRight) / 2 * -veX))
                    pointListe.Add(New AS_Point2d(px, py))
                    pointListe.Add(New AS_Point2d(px + (pOffsetLeft - pOffsetRight) / 2 * veY + (pOffsetRight - pOffsetLeft) / 2 * veX, py + (pOffsetLeft - pOffsetRight) / 2 * -veX + (pOffsetRight - pOffsetLeft) / 2 * veY))
                    pointListe.Add(New AS_Point2d(px, py))
                    pointListe.Add(New AS_Point2d(px + ((pOffsetRight - pOffsetLeft) / 2) * veY + (pOffsetRight - pOffsetLeft) / 2 * veX, py + ((pOffsetRight - pOffsetLeft) / 2) * -veX + (pOffsetRight - pOffsetLeft) / 2 * veY))
                    pointListe.Add(New AS_Point2d(px, py))
                    pointListe.Add(New AS_Point2d(px + (pOffsetRight - pOffsetLeft) * -xs, py + (pOffsetRight - pOffsetLeft) * -ys))

                Next


                ' The offset line is added forward without its last point and backward without its
                ' first, so the stroke returns along itself.
                For LineIndex As Integer = 0 To polOffset.Count - 2
                    polLine = polOffset.Vertex(LineIndex)
                    punkt = New AS_Point2d(polLine.X, polLine.Y)
                    pointListe.Add(punkt)
                Next
                For LineIndex As Integer = polOffset.Count - 1 To 1 Step -1
                    polLine = polOffset.Vertex(LineIndex)
                    punkt = New AS_Point2d(polLine.X, polLine.Y)
                    pointListe.Add(punkt)
                Next
            End If
        End If
        Return pointListe

    End Function

    ''' <summary>
    ''' Same end symbols as CreateOffsetSymbolLine, as AS_Point3d with z 0, with all sizes taken
    ''' from pOffsetRight - pOffsetLeft and the arrow depth scaled by pPfeilLengthFactor. Unless
    ''' pOnlySmbole, a band outline follows: the right offset forward and the left offset reversed,
    ''' both built from an optimised parallel clone of the path.
    ''' </summary>
    Public Function CreateOffsetSymbol2Line(ByVal pOffset As Double, ByVal pOffsetRight As Double, ByVal pOffsetLeft As Double, ByVal pPfeilLengthFactor As Double, ByVal pOnlySmbole As Boolean) As ArrayList
        Dim pointListe As New ArrayList
        If _Polyline.Count > 1 AndAlso Not _Polyline.IsClosed Then
            Dim index As Integer
            Dim vaX As Double = 0.0#
            Dim vaY As Double = 0.0#
            Dim veX As Double = 0.0#
            Dim veY As Double = 0.0#

            Dim px As Double = 0.0#
            Dim py As Double = 0.0#
            Dim xs As Double = 0.0#
            Dim ys As Double = 0.0#


            Dim Planelenght As Double = pOffsetRight - pOffsetLeft
            For index = 0 To 1
                If index = 0 Then
                    _Polyline.GetStartPoint(vaX, vaY, veX, veY)
                    xs = veX
                    ys = veY
                Else
                    _Polyline.GetEndPoint(vaX, vaY, veX, veY)
                    xs = -veX
                    ys = -veY
                End If

                px = vaX + (pOffsetRight + pOffsetLeft) / 2 * veY
                py = vaY + (pOffsetRight + pOffsetLeft) / 2 * -veX

                pointListe.Add(New AS_Point3d(px + (Planelenght) / 2 * veY, py + (Planelenght) / 2 * -veX, 0))
                pointListe.Add(New AS_Point3d(px + -(Planelenght) / 2 * veY, py + -(Planelenght) / 2 * -veX, 0))
                pointListe.Add(New AS_Point3d(px, py, 0))
                pointListe.Add(New AS_Point3d(px + -(Planelenght) / 2 * veY + Planelenght * pPfeilLengthFactor / 2 * veX, py + -(Planelenght) / 2 * -veX + Planelenght * pPfeilLengthFactor / 2 * veY, 0))
                pointListe.Add(New AS_Point3d(px, py, 0))
                pointListe.Add(New AS_Point3d(px + (Planelenght) / 2 * veY + Planelenght * pPfeilLengthFactor / 2 * veX, py + (Planelenght) / 2 * -veX + Planelenght * pPfeilLengthFactor / 2 * veY, 0))
                pointListe.Add(New AS_Point3d(px, py, 0))
                pointListe.Add(New AS_Point3d(px + Planelenght * -xs, py + Planelenght * -ys, 0))

            Next

            Dim polLine As AS_Vertex2d
            Dim punkt As AS_Point2d
            If Not pOnlySmbole Then
                Dim LineIndex As Integer
                Dim maxPolLine As Integer = _Polyline.Count - 1

                Dim polRight1 As New AS_Polyline
                Dim polLeft1 As New AS_Polyline
                Dim punkt3d As AS_Point3d = Nothing
                Dim istIndikator As Boolean = False
                ' When the path's ends meet in line, both offset lines are passed to Trim with a
                ' small negative amount at each end, and the band's end points get ColorIndex 2
                ' and 1 to mark them.
                If _Polyline.EndsMeetInLine Then
                    istIndikator = True

                End If
                Dim polOffset As AS_Polyline = _Polyline.CloneParallelOffsetOptimised(pOffsetRight, pOffsetLeft, AS_Static.IdentischToleranz * 2)
                polOffset.SetOffset(pOffsetRight)
                If polOffset.CreateParallele(polRight1) Then
                    polOffset.SetOffset(pOffsetLeft)
                    If polOffset.CreateParallele(polLeft1) Then
                        If _Polyline.EndsMeetInLine Then
                            polRight1.Trim(-AS_Static.ClipPlaneIdentischToleranz * 2, -AS_Static.ClipPlaneIdentischToleranz * 2)
                            polLeft1.Trim(-AS_Static.ClipPlaneIdentischToleranz * 2, -AS_Static.ClipPlaneIdentischToleranz * 2)
                        End If

                        For LineIndex = 0 To polRight1.Count - 1
                            polLine = polRight1.Vertex(LineIndex)
                            punkt3d = New AS_Point3d(polLine.X, polLine.Y, 0)
                            If istIndikator AndAlso LineIndex = polRight1.Count - 1 Then
                                punkt3d.ColorIndex = 2
                            End If
                            pointListe.Add(punkt3d)
                        Next
                        For LineIndex = polLeft1.Count - 1 To 0 Step -1
                            polLine = polLeft1.Vertex(LineIndex)
                            punkt3d = New AS_Point3d(polLine.X, polLine.Y, 0)
                            If istIndikator AndAlso LineIndex = 0 Then
                                punkt3d.ColorIndex = 1
                            End If
                            pointListe.Add(punkt3d)
                        Next
                    End If
                End If
            End If
        End If
        Return pointListe

    End Function

    ''' <summary>
    ''' Returns one point list per requested offset, built from an optimised parallel clone of the
    ''' open path. A failed offset still adds an empty list, so output positions match pOffsets.
    ''' When the ends meet in line the first point of each list gets ColorIndex 1. At least two
    ''' offsets are needed.
    ''' </summary>
    Public Function CreateOffsetLines(ByVal pOffsets As ArrayList, ByVal pOffsetRight As Double, ByVal pOffsetLeft As Double) As ArrayList
        Dim pointListe As New ArrayList
        If pOffsets.Count > 1 AndAlso _Polyline.Count > 1 AndAlso Not _Polyline.IsClosed Then
            Dim istIndikator As Boolean = False
            Dim maxPol2 As Integer = _Polyline.Count - 1
            If _Polyline.EndsMeetInLine Then
                istIndikator = True

            End If

            Dim polOffset As AS_Polyline = _Polyline.CloneParallelOffsetOptimised(pOffsetRight, pOffsetLeft, AS_Static.IdentischToleranz * 2)
            Dim offset As Double
            Dim pointListeLinie As ArrayList
            Dim offsetPolyline As AS_Polyline
            Dim polLine As AS_Vertex2d
            Dim punkt3d As AS_Point3d
            For lineOffset = 0 To pOffsets.Count - 1
                ' The ArrayList item comes back as Object and is converted to Double implicitly,
                ' which Option Strict Off allows.
                offset = pOffsets.Item(lineOffset)
                pointListeLinie = New ArrayList
                offsetPolyline = Nothing
                polOffset.SetOffset(offset)
                If polOffset.CreateParallele(offsetPolyline) Then
                    For LineIndex = 0 To offsetPolyline.Count - 1
                        polLine = offsetPolyline.Vertex(LineIndex)
                        punkt3d = New AS_Point3d(polLine.X, polLine.Y, 0)
                        If istIndikator AndAlso LineIndex = 0 Then
                            punkt3d.ColorIndex = 1
                        End If
                        pointListeLinie.Add(punkt3d)
                    Next
                End If

                pointListe.Add(pointListeLinie)
            Next
        End If
        Return pointListe

    End Function

    ''' <summary>
    ''' Start point and direction of an open path's first segment; closed paths and paths under two
    ''' knots return False.
    ''' </summary>
    Public Function GetStartKnot(ByRef X As Double, ByRef Y As Double, ByRef nvX As Double, ByRef nvY As Double) As Boolean

        If Not _IsClosed AndAlso _Knots.Count > 1 Then
            Dim Knot As AS_BisetKnot
            Knot = _Knots.Item(0)

            X = Knot.X
            Y = Knot.Y
            nvX = Knot.nvX
            nvY = Knot.nvY
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The end direction comes from the second-to-last knot, because Add never sets the last knot's
    ''' own direction on an open path.
    ''' </summary>
    Public Function GetEndKnot(ByRef X As Double, ByRef Y As Double, ByRef nvX As Double, ByRef nvY As Double) As Boolean
        If Not _IsClosed AndAlso _Knots.Count > 1 Then
            Dim Knot As AS_BisetKnot
            Dim KnotNext As AS_BisetKnot
            Knot = _Knots.Item(_Knots.Count - 1)
            KnotNext = _Knots.Item(_Knots.Count - 2)

            X = Knot.X
            Y = Knot.Y
            nvX = KnotNext.nvX
            nvY = KnotNext.nvY
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Closes only the tessellated polyline; the knot list and _IsClosed are unchanged.
    ''' </summary>
    Public Sub PolylineClose()
        _Polyline.Close()

    End Sub


    ''' <summary>
    ''' Re-tessellates with the current handles, then locates the point on the polyline with the
    ''' minimum distance plus 1.5 times MatheToleranz as tolerance and compares its arc position
    ''' with half the total length. Example: on a 10-long path a point found at 3 is nearer to the
    ''' start. A point that cannot be located returns False.
    ''' </summary>
    Public Function PointNearerToStart(ByVal pX As Double, ByVal pY As Double) As Boolean
        Createpolyline(False, False)
        Dim minLine As Double = _Polyline.GetMinDistance(New AS_Point2d(pX, pY))
        Dim LineBreak_LengthLeft As Double = 0

        If _Polyline.GetLengthByKoordinaten(pX, pY, minLine + AS_Static.MatheToleranz * 1.5, LineBreak_LengthLeft, 0, 0.0) Then
            If LineBreak_LengthLeft < _Polyline.Lenght / 2.0 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns a new polyline filled by CloneRemoveInLine with a quarter of
    ''' ClipPlaneIdentischToleranz, not _Polyline itself.
    ''' </summary>
    Public Function GetPolylineRemovedInLine() As AS_Polyline
        Dim _PolylineRemovedInLine = New AS_Polyline
        _Polyline.CloneRemoveInLine(_PolylineRemovedInLine, AS_Static.ClipPlaneIdentischToleranz / 4)

        Return _PolylineRemovedInLine
    End Function

    ''' <summary>
    ''' Returns a new polyline filled by _Polyline.Clone, so callers do not receive the field
    ''' itself.
    ''' </summary>
    Public Function GetPolyline() As AS_Polyline
        Dim _PolylineRemovedInLine = New AS_Polyline
        _Polyline.Clone(_PolylineRemovedInLine)
        Return _PolylineRemovedInLine
    End Function


    ''' <summary>
    ''' True when any knot's Neigung exceeds IdentischToleranz in magnitude.
    ''' </summary>
    Public Function IsKnotsGeneigt() As Boolean
        Dim i As Integer
        Dim k As AS_BisetKnot

        For i = 0 To _Knots.Count - 1
            k = _Knots.Item(i)
            If Math.Abs(k.Neigung) > AS_Static.IdentischToleranz Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when any knot has a type other than Knick_Point.
    ''' </summary>
    Public Function IsVerrundet() As Boolean
        Dim i As Integer
        Dim k As AS_BisetKnot

        For i = 0 To _Knots.Count - 1
            k = _Knots.Item(i)
            If k.Type <> AS_BisetKnot.AS_BisetKnotType.Knick_Point Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
