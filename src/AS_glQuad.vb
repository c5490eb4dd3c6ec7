' Represents a four-corner polygon with a layer index, an optional pass-through token, a bounding
' box and a normal computed once in the constructor from the first usable corners. Draw sends that
' single normal and the four corners as one GL quad, using the same (X, Z, -Y) axis swap as the
' line and triangle types.
Imports Tao.OpenGl

Public Class AS_GlQuad
    ''' <summary>
    ''' Stays (1, 0, 0) when no corner triple yields a normal.
    ''' </summary>
    Private _Vector As AS_Vector3d
    Private _Point0 As AS_Point3d
    Private _Point1 As AS_Point3d
    Private _Point2 As AS_Point3d
    Private _Point3 As AS_Point3d
    Private _LayerIndex As Integer
    Public PassThrough As AS_glPassThrough
    Private _BoundingBox As New AS_BoundingBox

    Public Property LayerIndex() As Integer
        Get
            Return _LayerIndex
        End Get
        Set(value As Integer)
            _LayerIndex = value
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

    Public Sub New()
        _Vector = New AS_Vector3d(1.0, 0.0, 0.0)
        _Point0 = New AS_Point3d(0.0, 0.0, 0.0)
        _Point1 = New AS_Point3d(0.0, 0.0, 0.0)
        _Point2 = New AS_Point3d(0.0, 0.0, 0.0)
        _Point3 = New AS_Point3d(0.0, 0.0, 0.0)
        _LayerIndex = 0
    End Sub

    ''' <summary>
    ''' Corners are stored, and later drawn, in the order given, which for GL_QUADS should run
    ''' around the edge of a planar convex quad.
    ''' </summary>
    Public Sub New(pPassThrough As AS_glPassThrough, pX0 As Double, pY0 As Double, pZ0 As Double, pX1 As Double, pY1 As Double, pZ1 As Double, pX2 As Double, pY2 As Double, pZ2 As Double, pX3 As Double, pY3 As Double, pZ3 As Double, pLayerIndex As Integer)
        PassThrough = pPassThrough
        _Vector = New AS_Vector3d(1.0, 0.0, 0.0)
        _Point0 = New AS_Point3d(pX0, pY0, pZ0)
        _Point1 = New AS_Point3d(pX1, pY1, pZ1)
        _Point2 = New AS_Point3d(pX2, pY2, pZ2)
        _Point3 = New AS_Point3d(pX3, pY3, pZ3)
        _BoundingBox.Begin(_Point0)
        _BoundingBox.NextPoint(_Point1, AS_Static.IdentischToleranz)
        _BoundingBox.NextPoint(_Point2, AS_Static.IdentischToleranz)
        _BoundingBox.NextPoint(_Point3, AS_Static.IdentischToleranz)
        Dim i As Integer = 0
        Dim lStartX As Double = pX0
        Dim lStartY As Double = pY0
        Dim lStartZ As Double = pZ0
        Dim lEndX As Double, lEndY As Double, lEndZ As Double
        i = 1
        Dim lTmpX1 As Double, lTmpY1 As Double, lTmpZ1 As Double
        Dim lNX As Double, lNY As Double, lNZ As Double
        Dim lResult As Integer
        ' P0 is fixed as the first point. The first later corner farther than the tolerance from
        ' P0 becomes the second point (i = 2). Each corner after that, if farther than the
        ' tolerance from the second point, is tried with GetNormalVektor, and the first result of
        ' 0 is stored negated. Example: with P0 = P1 = (0,0,0), P2 = (1,0,0) and P3 = (1,1,0), P1
        ' is skipped, P2 becomes the second point, and the normal comes from P0, P2 and P3.
        For j As Integer = 1 To 3
            Select Case j
                Case 1
                    lEndX = pX1 : lEndY = pY1 : lEndZ = pZ1
                Case 2
                    lEndX = pX2 : lEndY = pY2 : lEndZ = pZ2
                Case 3
                    lEndX = pX3 : lEndY = pY3 : lEndZ = pZ3
            End Select
            Select Case i
                Case 1
                    ' A corner that coincides with P0 is skipped instead of ending the search,
                    ' unlike in the triangle.
                    If Mathe.Distance3d(lStartX, lStartY, lStartZ, lEndX, lEndY, lEndZ) > AS_Static.IdentischToleranz Then
                        lTmpX1 = lEndX : lTmpY1 = lEndY : lTmpZ1 = lEndZ
                        i = 2
                    End If
                Case 2
                    If Mathe.Distance3d(lTmpX1, lTmpY1, lTmpZ1, lEndX, lEndY, lEndZ) > AS_Static.IdentischToleranz Then
                        lResult = Mathe.GetNormalVektor(lStartX, lStartY, lStartZ, lTmpX1, lTmpY1, lTmpZ1, lEndX, lEndY, lEndZ, lNX, lNY, lNZ, AS_Static.IdentischToleranz)
                        ' A nonzero result lets the loop try the next corner as the third point.
                        If lResult = 0 Then
                            _Vector = New AS_Vector3d(-lNX, -lNY, -lNZ)
                            Exit For
                        End If
                    End If
            End Select
        Next
        _LayerIndex = pLayerIndex
    End Sub
    Public Sub Draw()
        ' One normal serves all four vertices, so the quad is shaded flat.
        GL.glBegin(GL.GL_QUADS)
        GL.glNormal3f(CSng(_Vector.X), CSng(_Vector.Z), CSng(-_Vector.Y))
        GL.glVertex3f(CSng(_Point0.X), CSng(_Point0.Z), CSng(-_Point0.Y))
        GL.glVertex3f(CSng(_Point1.X), CSng(_Point1.Z), CSng(-_Point1.Y))
        GL.glVertex3f(CSng(_Point2.X), CSng(_Point2.Z), CSng(-_Point2.Y))
        GL.glVertex3f(CSng(_Point3.X), CSng(_Point3.Z), CSng(-_Point3.Y))
        GL.glEnd()
    End Sub
    Public Sub GetPoints(pPoints As ArrayList)
        pPoints.Add(New AS_Point3d(_Point0.X, _Point0.Y, _Point0.Z))
        pPoints.Add(New AS_Point3d(_Point1.X, _Point1.Y, _Point1.Z))
        pPoints.Add(New AS_Point3d(_Point2.X, _Point2.Y, _Point2.Z))
        pPoints.Add(New AS_Point3d(_Point3.X, _Point3.Y, _Point3.Z))
    End Sub
End Class 'AS_GlQuad
