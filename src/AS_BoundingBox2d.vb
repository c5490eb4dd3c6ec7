''' <summary>
''' Axis-aligned 2D box; all limits start at zero.
''' </summary>
Public Class AS_BoundingBox2d
    Private _MaxX As Double = 0
    Private _MinX As Double = 0
    Private _MaxY As Double = 0
    Private _MinY As Double = 0

#Region "Properties2d"
    Public Property MaxX() As Double
        Get
            Return _MaxX
        End Get
        Set(ByVal Value As Double)
            _MaxX = Value
        End Set
    End Property
    Public Property MinX() As Double
        Get
            Return _MinX
        End Get
        Set(ByVal Value As Double)
            _MinX = Value
        End Set
    End Property
    Public Property MaxY() As Double
        Get
            Return _MaxY
        End Get
        Set(ByVal Value As Double)
            _MaxY = Value
        End Set
    End Property
    Public Property MinY() As Double
        Get
            Return _MinY
        End Get
        Set(ByVal Value As Double)
            _MinY = Value
        End Set
    End Property

#End Region
#Region "Konstruktor"
    ''' <summary>
    ''' erzeugt einen defaultkonstruktor.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' erzeugt einen standartkonstruktor.
    ''' </summary>
    ''' <param name="pMaxX">die entsprechenden werte</param>
    ''' <param name="pMinX">die entsprechenden werte</param>
    ''' <param name="pMaxY">die entsprechenden werte</param>
    ''' <param name="pMinY">die entsprechenden werte</param>
    Public Sub New(ByVal pMaxX As Double, ByVal pMinX As Double, _
                   ByVal pMaxY As Double, ByVal pMinY As Double)
        _MaxX = pMaxX
        _MinX = pMinX
        _MaxY = pMaxY
        _MinY = pMinY
    End Sub
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' stellt fest, ob der punkt innerer bestandteil der box ist.
    ''' </summary>
    ''' <param name="pX">die entsprechenden werte</param>
    ''' <param name="pY">die entsprechenden werte</param>
    ''' <param name="pToleranz">werte, um die ordnung und die toleranztiefe festzustelle</param>
    ''' <returns>wahr, wenn der punkte ein element der box ist, ansonsten falsch</returns>
    Public Function PointIsIn(ByVal pX As Double, ByVal pY As Double, ByVal pToleranz As Double) As Boolean
        ' Comparisons are strict and the tolerance widens the box. Example: box X 0 to 10, X 10 is
        ' outside with tolerance 0 and inside with 0.01. A negative tolerance shrinks the box.
        If _MaxX > pX - pToleranz _
        AndAlso _MinX < pX + pToleranz _
        AndAlso _MaxY > pY - pToleranz _
        AndAlso _MinY < pY + pToleranz Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' stellt fest, ob diese box die andere box überlappen
    ''' </summary>
    ''' <param name="pThatBox">die box, die überprüft werden muß</param>
    ''' <param name="pToleranz">werte, um die ordnung und die toleranztiefe festzustelle</param>
    ''' <returns>wahr, wenn die boxen sich überschneiden, ansonsten falsch</returns>
    Public Function Overlaps(ByVal pThatBox As AS_BoundingBox2d, ByVal pToleranz As Double) As Boolean
        ' Here the tolerance is subtracted, unlike PointIsIn and the 3D Touches, so the boxes must
        ' overlap by more than pToleranz on each axis. Example: this X 0 to 10, that X 9.5 to 20,
        ' tolerance 1: 10 is not above 10.5, so False.
        If _MaxX > pThatBox.MinX + pToleranz _
        AndAlso _MinX < pThatBox.MaxX - pToleranz _
        AndAlso _MaxY > pThatBox.MinY + pToleranz _
        AndAlso _MinY < pThatBox.MaxY - pToleranz Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region
End Class
