''' <summary>
''' Defines four node types (joints, intervals, 2-D vertices and bare X values), each carrying its
''' own data plus two independent doubly linked chains: OrigNext/OrigPrev and Next/Prev. One chain
''' can keep an initial order while the other is relinked. None of the classes links or unlinks
''' nodes itself, so callers wire both chains, and a node may sit at different positions in each.
''' AS_BoolPolyJoint refers to an AS_BoolVertex2d and to a partner joint, and Cange or SetPair set
''' that partner link on both sides. AS_BoolStrecke keeps StartL no greater than EndL when built by
''' its two-value constructor or Cange, and every method that moves an end recomputes Laenge.
''' </summary>
Public Class AS_BoolPolyJoint
    Private _X As Double
    Private _DirectionIsStartToEnd As Boolean
    Private _IsMin As Boolean
    Private _Vertex As AS_BoolVertex2d

    ''' <summary>
    ''' Partner joint. Cange and SetPair set the link both ways, while the constructor leaves it
    ''' Nothing.
    ''' </summary>
    Private _PairJoint As AS_BoolPolyJoint

    ''' <summary>
    ''' Links of the first chain, separate from _Next/_Prev below. No method of this class reads or
    ''' changes them.
    ''' </summary>
    Private _OrigNext As AS_BoolPolyJoint
    Private _OrigPrev As AS_BoolPolyJoint
    Private _OrigIndex As Integer

    Private _Next As AS_BoolPolyJoint
    Private _Prev As AS_BoolPolyJoint

    Public Property X As Double
        Set(ByVal value As Double)
            _X = value
        End Set
        Get
            Return _X
        End Get
    End Property
    Public Property DirectionIsStartToEnd As Boolean
        Set(ByVal value As Boolean)
            _DirectionIsStartToEnd = value
        End Set
        Get
            Return _DirectionIsStartToEnd
        End Get
    End Property
    Public Property IsMin As Boolean
        Set(ByVal value As Boolean)
            _IsMin = value
        End Set
        Get
            Return _IsMin
        End Get
    End Property
    Public Property Vertex As AS_BoolVertex2d
        Set(ByVal value As AS_BoolVertex2d)
            _Vertex = value
        End Set
        Get
            Return _Vertex
        End Get
    End Property
    Public Property PairJoint As AS_BoolPolyJoint
        Set(ByVal value As AS_BoolPolyJoint)
            _PairJoint = value
        End Set
        Get
            Return _PairJoint
        End Get
    End Property
    Public Property OrigIndex As Integer
        Set(ByVal value As Integer)
            _OrigIndex = value
        End Set
        Get
            Return _OrigIndex
        End Get
    End Property

    Public Property OrigNext As AS_BoolPolyJoint
        Set(ByVal value As AS_BoolPolyJoint)
            _OrigNext = value
        End Set
        Get
            Return _OrigNext
        End Get
    End Property
    Public Property OrigPrev As AS_BoolPolyJoint
        Set(ByVal value As AS_BoolPolyJoint)
            _OrigPrev = value
        End Set
        Get
            Return _OrigPrev
        End Get
    End Property

    Public Property [Next] As AS_BoolPolyJoint
        Set(ByVal value As AS_BoolPolyJoint)
            _Next = value
        End Set
        Get
            Return _Next
        End Get
    End Property
    Public Property Prev As AS_BoolPolyJoint
        Set(ByVal value As AS_BoolPolyJoint)
            _Prev = value
        End Set
        Get
            Return _Prev
        End Get
    End Property

    ''' <summary>
    ''' pDirectionIsStartToEnd is a Double read as a flag: zero becomes False and anything else
    ''' True, so 1 and -1 both give True. The chain links start as Nothing.
    ''' </summary>
    Public Sub New(ByVal pX As Double, ByVal pDirectionIsStartToEnd As Double, ByVal pVertex As AS_BoolVertex2d, ByVal pIsMin As Boolean)
        _X = pX
        ' NaN compares unequal to 0, so it also yields True.
        _DirectionIsStartToEnd = Not (pDirectionIsStartToEnd = 0)
        _Vertex = pVertex
        _IsMin = pIsMin
        _PairJoint = Nothing
    End Sub

    ''' <summary>
    ''' Reuses this joint for a new position by replacing X, direction, vertex and partner, while
    ''' keeping IsMin and both chains. Passing a partner also points that partner back at this
    ''' joint. Passing Nothing clears only this side, and any joint previously paired with this one
    ''' still points here.
    ''' </summary>
    Public Sub Cange(ByVal pX As Double, ByVal pDirectionIsStartToEnd As Double, ByVal pVertex As AS_BoolVertex2d, ByVal pPairJoint As AS_BoolPolyJoint)
        _X = pX
        _DirectionIsStartToEnd = Not (pDirectionIsStartToEnd = 0)
        _Vertex = pVertex
        _PairJoint = pPairJoint
        ' The back-link goes through the PairJoint property, which now holds pPairJoint, so this
        ' check keeps the call off Nothing.
        If Not pPairJoint Is Nothing Then
            PairJoint.PairJoint = Me
        End If
    End Sub

    ''' <summary>
    ''' pPairJoint must not be Nothing, because it is dereferenced first. It is taken ByRef but
    ''' never reassigned, so the caller's variable still refers to the same joint. Pairing a joint
    ''' with itself leaves its PairJoint pointing at itself.
    ''' </summary>
    Public Sub SetPair(ByRef pPairJoint As AS_BoolPolyJoint)
        pPairJoint.PairJoint = Me
        _PairJoint = pPairJoint
    End Sub

End Class



''' <summary>
''' Interval on one axis from StartL to EndL, with its length cached in Laenge. Geloescht is a flag
''' set only by callers, and the class neither reads it nor takes the node out of a chain.
''' </summary>
Public Class AS_BoolStrecke
    Private _StartL As Double
    Private _EndL As Double
    ''' <summary>
    ''' Cached EndL - StartL, refreshed by every method that changes an end, so the getter does no
    ''' arithmetic.
    ''' </summary>
    Private _Laenge As Double
    Private _Geloescht As Boolean

    Private _OrigNext As AS_BoolStrecke
    Private _OrigPrev As AS_BoolStrecke

    Private _Next As AS_BoolStrecke
    Private _Prev As AS_BoolStrecke

    Public ReadOnly Property StartL As Double
        Get
            Return _StartL
        End Get
    End Property
    Public ReadOnly Property EndL As Double
        Get
            Return _EndL
        End Get
    End Property
    Public ReadOnly Property Laenge As Double
        Get
            Return _Laenge
        End Get
    End Property
    Public Property Geloescht As Boolean
        Set(ByVal value As Boolean)
            _Geloescht = value
        End Set
        Get
            Return _Geloescht
        End Get
    End Property

    Public Property OrigNext As AS_BoolStrecke
        Set(ByVal value As AS_BoolStrecke)
            _OrigNext = value
        End Set
        Get
            Return _OrigNext
        End Get
    End Property
    Public Property OrigPrev As AS_BoolStrecke
        Set(ByVal value As AS_BoolStrecke)
            _OrigPrev = value
        End Set
        Get
            Return _OrigPrev
        End Get
    End Property

    Public Property [Next] As AS_BoolStrecke
        Set(ByVal value As AS_BoolStrecke)
            _Next = value
        End Set
        Get
            Return _Next
        End Get
    End Property
    Public Property Prev As AS_BoolStrecke
        Set(ByVal value As AS_BoolStrecke)
            _Prev = value
        End Set
        Get
            Return _Prev
        End Get
    End Property

    ''' <summary>
    ''' Leaves both ends, Laenge and Geloescht at their defaults of 0 and False, which is consistent
    ''' since 0 - 0 = 0.
    ''' </summary>
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Arguments may come in either order: New(7, 3) stores StartL 3, EndL 7 and Laenge 4.
    ''' </summary>
    Public Sub New(ByVal StartL As Double, ByVal EndL As Double)
        _StartL = Math.Min(StartL, EndL)
        _EndL = Math.Max(StartL, EndL)
        _Laenge = _EndL - _StartL
        _Geloescht = False
    End Sub

    ''' <summary>
    ''' Moves one end without the Min/Max ordering used by New and Cange, so the caller passes an
    ''' EndL not below StartL to keep Laenge non-negative. For example, StartL 3 with EndL 1 gives
    ''' Laenge -2.
    ''' </summary>
    Public Sub CangeEndL(ByVal EndL As Double)
        _EndL = EndL
        _Laenge = _EndL - _StartL
    End Sub
    ''' <summary>
    ''' Counterpart of CangeEndL for the other end: a StartL above EndL gives a negative Laenge.
    ''' </summary>
    Public Sub CangeStartL(ByVal StartL As Double)
        _StartL = StartL
        _Laenge = _EndL - _StartL
    End Sub
    Public Sub Cange(ByVal StartL As Double, ByVal EndL As Double)
        ' Equal values take the Else branch, which stores the same number twice and gives Laenge
        ' 0. Cange(5, 2) gives StartL 2, EndL 5 and Laenge 3.
        If (StartL < EndL) Then
            _StartL = StartL
            _EndL = EndL
        Else
            _StartL = EndL
            _EndL = StartL
        End If
        _Laenge = _EndL - _StartL

    End Sub

End Class

''' <summary>
''' Polygon vertex in the plane. Callers fill in OrigIndex and both chains, and AS_BoolPolyJoint
''' refers to these objects through its Vertex property.
''' </summary>
Public Class AS_BoolVertex2d

    Private _X As Double
    Private _Y As Double
    Private _EdgeIsRounded As Boolean
    Private _OrigNext As AS_BoolVertex2d
    Private _OrigPrev As AS_BoolVertex2d
    Private _OrigIndex As Integer

    Private _Next As AS_BoolVertex2d
    Private _Prev As AS_BoolVertex2d
#Region "Properties"
    Public Property EdgeIsRounded As Boolean
        Set(ByVal value As Boolean)
            _EdgeIsRounded = value
        End Set
        Get
            Return _EdgeIsRounded
        End Get
    End Property
    Public Property OrigIndex As Integer
        Set(ByVal value As Integer)
            _OrigIndex = value
        End Set
        Get
            Return _OrigIndex
        End Get
    End Property
    Public Property X As Double
        Set(ByVal value As Double)
            _X = value
        End Set
        Get
            Return _X
        End Get
    End Property
    Public Property Y As Double
        Set(ByVal value As Double)
            _Y = value
        End Set
        Get
            Return _Y
        End Get
    End Property

    Public Property OrigNext As AS_BoolVertex2d
        Set(ByVal value As AS_BoolVertex2d)
            _OrigNext = value
        End Set
        Get
            Return _OrigNext
        End Get
    End Property
    Public Property OrigPrev As AS_BoolVertex2d
        Set(ByVal value As AS_BoolVertex2d)
            _OrigPrev = value
        End Set
        Get
            Return _OrigPrev
        End Get
    End Property

    Public Property [Next] As AS_BoolVertex2d
        Set(ByVal value As AS_BoolVertex2d)
            _Next = value
        End Set
        Get
            Return _Next
        End Get
    End Property
    Public Property Prev As AS_BoolVertex2d
        Set(ByVal value As AS_BoolVertex2d)
            _Prev = value
        End Set
        Get
            Return _Prev
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Sets the same values the fields would default to anyway, so a new vertex is unrounded, has
    ''' index 0, sits at (0, 0) and has no links.
    ''' </summary>
    Public Sub New()
        _EdgeIsRounded = False
        _OrigIndex = 0
    End Sub

End Class

''' <summary>
''' Holds a single X value in the same two-chain layout as the other classes, with no other data or
''' behaviour.
''' </summary>
Public Class AS_BoolX
    Private _X As Double
    Private _OrigNext As AS_BoolX
    Private _OrigPrev As AS_BoolX
    Private _Next As AS_BoolX
    Private _Prev As AS_BoolX

#Region "Properties"
    Public Property X As Double
        Set(ByVal value As Double)
            _X = value
        End Set
        Get
            Return _X
        End Get
    End Property
    Public Property OrigNext As AS_BoolX
        Set(ByVal value As AS_BoolX)
            _OrigNext = value
        End Set
        Get
            Return _OrigNext
        End Get
    End Property
    Public Property OrigPrev As AS_BoolX
        Set(ByVal value As AS_BoolX)
            _OrigPrev = value
        End Set
        Get
            Return _OrigPrev
        End Get
    End Property

    Public Property [Next] As AS_BoolX
        Set(ByVal value As AS_BoolX)
            _Next = value
        End Set
        Get
            Return _Next
        End Get
    End Property
    Public Property Prev As AS_BoolX
        Set(ByVal value As AS_BoolX)
            _Prev = value
        End Set
        Get
            Return _Prev
        End Get
    End Property
#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The parameterless constructor leaves X at 0. This one sets X directly and leaves all four
    ''' links Nothing.
    ''' </summary>
    Public Sub New(ByVal pX As Double)
        _X = pX
    End Sub

End Class
