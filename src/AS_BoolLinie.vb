''' <summary>
''' Holds one straight segment in 3D as start and end coordinates, a flag marking the edge as
''' rounded, and four links to other segments of the same type. The links come in two independent
''' pairs, Next/Prev and OrigNext/OrigPrev, so one segment can sit in two separate chains at once.
''' The class never sets or follows these links itself. Both constructors and Change set only the
''' coordinates and the flag, so the caller must wire the links and keep them consistent.
''' </summary>
Public Class AS_BoolLinie

    Private _StartX As Double
    Private _StartY As Double
    Private _StartZ As Double
    Private _EndX As Double
    Private _EndY As Double
    Private _EndZ As Double
    ''' <summary>
    ''' Defaults to False, and the parameterless constructor leaves it that way.
    ''' </summary>
    Private _EdgeIsRounded As Boolean = False
    ''' <summary>
    ''' A second pair of links beside Next/Prev. No code here keeps the two pairs in step or checks
    ''' that a.Next.Prev is a.
    ''' </summary>
    Private _OrigNext As AS_BoolLinie
    Private _OrigPrev As AS_BoolLinie
    Private _Next As AS_BoolLinie
    Private _Prev As AS_BoolLinie

    Public Property EdgeIsRounded() As Boolean
        Get
            Return _EdgeIsRounded
        End Get
        Set(ByVal value As Boolean)
            _EdgeIsRounded = value
        End Set
    End Property

    Public Property StartX() As Double
        Get
            Return _StartX
        End Get
        Set(ByVal p_StartX As Double)
            _StartX = p_StartX
        End Set
    End Property

    Public Property StartY() As Double
        Get
            Return _StartY
        End Get
        Set(ByVal p_StartY As Double)
            _StartY = p_StartY
        End Set
    End Property

    Public Property StartZ() As Double
        Get
            Return _StartZ
        End Get
        Set(ByVal p_StartZ As Double)
            _StartZ = p_StartZ
        End Set
    End Property

    Public Property EndX() As Double
        Get
            Return _EndX
        End Get
        Set(ByVal p_EndX As Double)
            _EndX = p_EndX
        End Set
    End Property

    Public Property EndY() As Double
        Get
            Return _EndY
        End Get
        Set(ByVal p_EndY As Double)
            _EndY = p_EndY
        End Set
    End Property

    Public Property EndZ() As Double
        Get
            Return _EndZ
        End Get
        Set(ByVal p_EndZ As Double)
            _EndZ = p_EndZ
        End Set
    End Property

    Public Property OrigNext() As AS_BoolLinie
        Get
            Return _OrigNext
        End Get
        Set(ByVal value As AS_BoolLinie)
            _OrigNext = value
        End Set
    End Property

    Public Property OrigPrev() As AS_BoolLinie
        Get
            Return _OrigPrev
        End Get
        Set(ByVal value As AS_BoolLinie)
            _OrigPrev = value
        End Set
    End Property

    ''' <summary>
    ''' Brackets are needed because Next is a Visual Basic keyword; after a dot, callers can write
    ''' seg.Next without them.
    ''' </summary>
    Public Property [Next]() As AS_BoolLinie
        Get
            Return _Next
        End Get
        Set(ByVal value As AS_BoolLinie)
            _Next = value
        End Set
    End Property

    Public Property Prev() As AS_BoolLinie
        Get
            Return _Prev
        End Get
        Set(ByVal value As AS_BoolLinie)
            _Prev = value
        End Set
    End Property

    ''' <summary>
    ''' Yields a zero-length segment at the origin, with EdgeIsRounded False and all four links
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        _StartX = 0.0
        _StartY = 0.0
        _StartZ = 0.0
        _EndX = 0.0
        _EndY = 0.0
        _EndZ = 0.0
    End Sub

    Public Sub New(ByVal pStartX As Double, ByVal pStartY As Double, ByVal pStartZ As Double, _
                   ByVal pEndX As Double, ByVal pEndY As Double, ByVal pEndZ As Double, _
                   ByVal pEdgeIsRounded As Boolean)
        _StartX = pStartX
        _StartY = pStartY
        _StartZ = pStartZ
        _EndX = pEndX
        _EndY = pEndY
        _EndZ = pEndZ
        _EdgeIsRounded = pEdgeIsRounded
    End Sub

    ''' <summary>
    ''' Overwrites all six coordinates and the flag exactly as the full constructor does, but keeps
    ''' the four links. A segment can therefore be reshaped without unlinking it from either chain.
    ''' </summary>
    Public Sub Change(ByVal pStartX As Double, ByVal pStartY As Double, ByVal pStartZ As Double, _
                      ByVal pEndX As Double, ByVal pEndY As Double, ByVal pEndZ As Double, _
                      ByVal pEdgeIsRounded As Boolean)
        _StartX = pStartX
        _StartY = pStartY
        _StartZ = pStartZ
        _EndX = pEndX
        _EndY = pEndY
        _EndZ = pEndZ
        _EdgeIsRounded = pEdgeIsRounded
    End Sub

End Class
