''' <summary>
''' A mutable 3D point that carries an integer colour index next to its coordinates. The
''' parameterless and three-value constructors leave the colour index at 0. The copying constructor
''' takes only X, Y and Z from its source, so a copy also gets colour 0. Only the four-value
''' constructor sets the colour.
''' </summary>
Public Class AS_Point3d
    Dim _X As Double
    Dim _Y As Double
    Dim _Z As Double
    Dim _ColorIndex As Integer = 0
#Region "Properties"
    Public Property X() As Double
        Get
            Return _X
        End Get
        Set(ByVal Value As Double)
            _X = Value
        End Set
    End Property
    Public Property Y() As Double
        Get
            Return _Y
        End Get
        Set(ByVal Value As Double)
            _Y = Value
        End Set
    End Property
    Public Property Z() As Double
        Get
            Return _Z
        End Get
        Set(ByVal Value As Double)
            _Z = Value
        End Set
    End Property
    Public Property ColorIndex() As Integer
        Get
            Return _ColorIndex
        End Get
        Set(ByVal Value As Integer)
            _ColorIndex = Value
        End Set
    End Property
#End Region
#Region "Constructor"
    Public Sub New()
        _X = 0
        _Y = 0
        _Z = 0
    End Sub
    Public Sub New(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double)
        _X = pX
        _Y = pY
        _Z = pZ
    End Sub
    Public Sub New(ByVal pPoint As AS_Point3d)
        _X = pPoint.X
        _Y = pPoint.Y
        _Z = pPoint.Z
    End Sub
    Public Sub New(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double, ByVal pColorIndex As Integer)
        _X = pX
        _Y = pY
        _Z = pZ
        _ColorIndex = pColorIndex
    End Sub


#End Region
End Class
