''' <summary>
''' Describes a box-shaped volume as a local coordinate system plus three extents measured along it.
''' All values are plain mutable fields. A new instance starts with the world-aligned default
''' coordinate system and with zero length, width and height.
''' </summary>
Public Class AS_BoundingBeam
    Private _Koordinaten As AS_CoordinatenSystem = New AS_CoordinatenSystem()
    Private _Length As Double = 0
    Private _Width As Double = 0
    Private _Height As Double = 0

#Region "Properties2d"
    Public Property Koordinaten() As AS_CoordinatenSystem
        Get
            Return _Koordinaten
        End Get
        Set(ByVal Value As AS_CoordinatenSystem)
            _Koordinaten = Value
        End Set
    End Property
    Public Property Length() As Double
        Get
            Return _Length
        End Get
        Set(ByVal Value As Double)
            _Length = Value
        End Set
    End Property
    Public Property Width() As Double
        Get
            Return _Width
        End Get
        Set(ByVal Value As Double)
            _Width = Value
        End Set
    End Property
    Public Property Height() As Double
        Get
            Return _Height
        End Get
        Set(ByVal Value As Double)
            _Height = Value
        End Set
    End Property

#End Region

#Region "Konstruktor"
    Public Sub New()
        'Defaultkonstruktor
    End Sub
    ''' <summary>
    ''' The arguments come in the order length, height, width, and each one is stored in its
    ''' matching field. The coordinate system is kept by reference, since AS_CoordinatenSystem is a
    ''' class, so later changes to that object show up in this beam.
    ''' </summary>
    Public Sub New(ByVal pKoordinaten As AS_CoordinatenSystem, ByVal pLength As Double, ByVal pHeight As Double, ByVal pWidth As Double)
        _Koordinaten = pKoordinaten
        _Length = pLength
        _Width = pWidth
        _Height = pHeight
    End Sub

#End Region

End Class
