' Represents a triangle with a layer index, an optional pass-through token, a bounding box and a
' normal computed once in the constructor from its corners. Draw sends that normal and the three
' corners as one GL triangle, mapping model (X, Y, Z) to GL (X, Z, -Y).
Imports Tao.OpenGl

Public Class AS_GlTriangle
    ''' <summary>
    ''' Stays (1, 0, 0) when the corners give no normal.
    ''' </summary>
    Private _Vector As AS_Vector3d
    Private _Point0 As AS_Point3d
    Private _Point1 As AS_Point3d
    Private _Point2 As AS_Point3d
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
        _LayerIndex = 0
    End Sub

    Public Sub New(pPassThrough As AS_glPassThrough, pX0 As Double, pY0 As Double, pZ0 As Double, pX1 As Double, pY1 As Double, pZ1 As Double, pX2 As Double, pY2 As Double, pZ2 As Double, pLayerIndex As Integer)
        PassThrough = pPassThrough
        _Vector = New AS_Vector3d(1.0, 0.0, 0.0)
        _Point0 = New AS_Point3d(pX0, pY0, pZ0)
        _Point1 = New AS_Point3d(pX1, pY1, pZ1)
        _Point2 = New AS_Point3d(pX2, pY2, pZ2)
        _BoundingBox.Begin(_Point0)
        _BoundingBox.NextPoint(_Point1, AS_Static.IdentischToleranz)
        _BoundingBox.NextPoint(_Point2, AS_Static.IdentischToleranz)
        Dim i As Integer = 0
        Dim lStartX As Double = pX0
        Dim lStartY As Double = pY0
        Dim lStartZ As Double = pZ0
        Dim lEndX As Double, lEndY As Double, lEndZ As Double
        i = 1
        Dim lTmpX1 As Double, lTmpY1 As Double, lTmpZ1 As Double
        Dim lNX As Double, lNY As Double, lNZ As Double
        Dim lResult As Integer
        ' A normal is found only when P1 is farther than the tolerance from P0, P2 is farther than
        ' it from P1, and GetNormalVektor returns 0 for P0, P1, P2; otherwise the default stays.
        ' Example: corners (0,0,0), (1,0,0), (0,1,0) reach the call, while (0,0,0), (0,0,0),
        ' (0,1,0) stop at the first test.
        For j As Integer = 1 To 2
            Select Case j
                Case 1
                    lEndX = pX1 : lEndY = pY1 : lEndZ = pZ1
                Case 2
                    lEndX = pX2 : lEndY = pY2 : lEndZ = pZ2
            End Select
            Select Case i
                Case 1
                    If Mathe.Distance3d(lStartX, lStartY, lStartZ, lEndX, lEndY, lEndZ) > AS_Static.IdentischToleranz Then
                        lTmpX1 = lEndX : lTmpY1 = lEndY : lTmpZ1 = lEndZ
                        i = 2
                    Else
                        ' With no third corner left to take its place, a second corner coinciding
                        ' with P0 ends the search.
                        Exit For
                    End If
                Case 2
                    If Mathe.Distance3d(lTmpX1, lTmpY1, lTmpZ1, lEndX, lEndY, lEndZ) > AS_Static.IdentischToleranz Then
                        lResult = Mathe.GetNormalVektor(lStartX, lStartY, lStartZ, lTmpX1, lTmpY1, lTmpZ1, lEndX, lEndY, lEndZ, lNX, lNY, lNZ, AS_Static.IdentischToleranz)
                        If lResult = 0 Then
                            ' The normal returned for P0, P1, P2 is stored negated.
                            _Vector = New AS_Vector3d(-lNX, -lNY, -lNZ)
                            Exit For
                        End If
                    End If
            End Select
        Next
        _LayerIndex = pLayerIndex
    End Sub
    Public Sub Draw()
        ' Vertices are sent in stored order, so their winding is the order passed to the
        ' constructor.
        GL.glBegin(GL.GL_TRIANGLES)
        GL.glNormal3f(CSng(_Vector.X), CSng(_Vector.Z), CSng(-_Vector.Y))
        GL.glVertex3f(CSng(_Point0.X), CSng(_Point0.Z), CSng(-_Point0.Y))
        GL.glVertex3f(CSng(_Point1.X), CSng(_Point1.Z), CSng(-_Point1.Y))
        GL.glVertex3f(CSng(_Point2.X), CSng(_Point2.Z), CSng(-_Point2.Y))
        GL.glEnd()
    End Sub
    Public Sub GetPoints(pPoints As ArrayList)
        ' Copies are appended, three per call.
        pPoints.Add(New AS_Point3d(_Point0.X, _Point0.Y, _Point0.Z))
        pPoints.Add(New AS_Point3d(_Point1.X, _Point1.Y, _Point1.Z))
        pPoints.Add(New AS_Point3d(_Point2.X, _Point2.Y, _Point2.Z))
    End Sub
End Class 'AS_GlTriangle
