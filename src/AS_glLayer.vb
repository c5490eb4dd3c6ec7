''' <summary>
''' Holds a display layer's name, colour and visibility flag; the default is an unnamed, black,
''' visible layer.
''' </summary>
Public Class AS_GlLayer
    Private _Name As String = ""
    Private _Color As Color
    Private _IsVisible As Boolean = True

    Public Property IsVisible() As Boolean
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            _IsVisible = Value
        End Set
    End Property
    Public Property Color() As Color
        Get
            Return _Color
        End Get
        Set(value As Color)
            _Color = Value
        End Set
    End Property
    Public Sub New()
        _Name = ""
        _Color = Color.Black
        _IsVisible = True
    End Sub
    ''' <summary>
    ''' pIsVisible is an Integer converted to Boolean, so any nonzero value makes the layer visible.
    ''' </summary>
    Public Sub New(pName As String, pColor As Color, pIsVisible As Integer)
        _Name = pName
        _Color = pColor
        _IsVisible = pIsVisible
    End Sub
End Class 'AS_GlLayer
