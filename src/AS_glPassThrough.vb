' Wraps an integer token that Draw writes with glPassThrough. In feedback render mode this places
' a marker in the OpenGL feedback buffer; in other modes it is ignored.
Imports Tao.OpenGl

Public Class AS_glPassThrough
    Private _Token As Integer = 0
    Public Property Token() As Integer
        Get
            Return _Token
        End Get
        Set(value As Integer)
            _Token = value
        End Set
    End Property
    Public Sub New(pNameInteger As Integer)
        _Token = pNameInteger
    End Sub
    Public Sub Draw()
        GL.glPassThrough(_Token)
    End Sub
End Class 'AS_glPassThrough
