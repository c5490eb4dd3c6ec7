''' <summary>
''' A mutable 2D point holding two doubles. The parameterless constructor places it at (0, 0), and
''' the other constructor takes X and Y as given.
''' </summary>
Public Class AS_Point2d
    Dim _X As Double
    Dim _Y As Double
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

#End Region
#Region "Constructor"
    Public Sub New()
        _X = 0
        _Y = 0
    End Sub
    Public Sub New(ByVal pX As Double, ByVal pY As Double)
        _X = pX
        _Y = pY
    End Sub

#End Region
End Class
