''' <summary>
''' Holds one hole as an outline polyline (Umriss), a settable Index, an IsGeneigt flag that starts
''' False, and an initially empty ArrayList NeigungsLines3d. It has no behavior of its own.
''' </summary>
Public Class AS_Hole
    Public Umriss As AS_BisetPolyline
    Private _IsGeneigt As Boolean = False

    Public NeigungsLines3d As New ArrayList
    Private _Index As Integer = 0
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property
    Public Property IsGeneigt() As Boolean
        Get
            Return (_IsGeneigt)
        End Get
        Set(ByVal value As Boolean)
            _IsGeneigt = value
        End Set
    End Property
    Sub New(ByVal pPolyline As AS_BisetPolyline)
        _IsGeneigt = False
        Umriss = pPolyline
    End Sub
End Class
