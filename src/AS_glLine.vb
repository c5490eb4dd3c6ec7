' Represents a straight segment between two 3D points, with a layer index, an optional
' pass-through token and a bounding box built once from both ends. Draw emits it as an
' immediate-mode OpenGL line, mapping model (X, Y, Z) to GL (X, Z, -Y).
Imports Tao.OpenGl

Public Class AS_GlLine
    ''' <summary>
    ''' Normal sent with the line. Both constructors set it to (1, 0, 0), and nothing here changes
    ''' it.
    ''' </summary>
    Private _Vector As AS_Vector3d
    Private _StartPoint As AS_Point3d
    Private _EndPoint As AS_Point3d
    Private _LayerIndex As Integer

    ''' <summary>
    ''' May be Nothing. Draw does not emit it, so the token has to be drawn separately.
    ''' </summary>
    Public PassThrough As AS_glPassThrough
    Private _BoundingBox As New AS_BoundingBox
    Public Property StartPoint() As AS_Point3d
        Get
            Return _StartPoint
        End Get
        Set(value As AS_Point3d)
            _StartPoint = Value
        End Set
    End Property

    Public Property EndPoint() As AS_Point3d
        Get
            Return _EndPoint
        End Get
        Set(value As AS_Point3d)
            _EndPoint = Value
        End Set
    End Property

    Public Property LayerIndex() As Integer
        Get
            Return _LayerIndex
        End Get
        Set(value As Integer)
            _LayerIndex = Value
        End Set
    End Property

    Public Property BoundingBox() As AS_BoundingBox
        Get
            Return _BoundingBox
        End Get
        Set(value As AS_BoundingBox)
            _BoundingBox = value
        End Set
    End Property

    ''' <summary>
    ''' No points are fed to the bounding box here.
    ''' </summary>
    Public Sub New()
        _Vector = New AS_Vector3d(1.0, 0.0, 0.0)
        _StartPoint = New AS_Point3d(0.0, 0.0, 0.0)
        _EndPoint = New AS_Point3d(0.0, 0.0, 0.0)
        _LayerIndex = 0
    End Sub
    Public Sub New(pPassThrough As AS_glPassThrough, pX0 As Double, pY0 As Double, pZ0 As Double, pX1 As Double, pY1 As Double, pZ1 As Double, pLayerIndex As Integer)
        PassThrough = pPassThrough
        _Vector = New AS_Vector3d(1.0, 0.0, 0.0)
        _StartPoint = New AS_Point3d(pX0, pY0, pZ0)
        _EndPoint = New AS_Point3d(pX1, pY1, pZ1)
        _LayerIndex = pLayerIndex
        ' The box is seeded with the start point and then grown by the end point.
        _BoundingBox.Begin(_StartPoint)
        _BoundingBox.NextPoint(_EndPoint, AS_Static.IdentischToleranz)
    End Sub
    Public Sub Draw()
        GL.glBegin(GL.GL_LINES)
        ' The same axis swap applies to the normal and to both vertices. This needs a current GL
        ' context and must not run inside another glBegin/glEnd pair.
        GL.glNormal3f(CSng(_Vector.X), CSng(_Vector.Z), CSng(-_Vector.Y))
        GL.glVertex3f(CSng(_StartPoint.X), CSng(_StartPoint.Z), CSng(-_StartPoint.Y))
        GL.glVertex3f(CSng(_EndPoint.X), CSng(_EndPoint.Z), CSng(-_EndPoint.Y))
        GL.glEnd()
    End Sub
    Public Sub GetPoints(pPoints As ArrayList)
        ' Copies are appended, so callers can change them without moving the line.
        pPoints.Add(New AS_Point3d(_StartPoint.X, _StartPoint.Y, _StartPoint.Z))
        pPoints.Add(New AS_Point3d(_EndPoint.X, _EndPoint.Y, _EndPoint.Z))
    End Sub
End Class 'AS_GlLine
