' Holds a circle as a centre and a radius and turns it into sample points. AddToPolyline appends
' an arc between two directions to a polyline and reports the arc's mid point. Both
' GetCirclePoints overloads instead fill a caller-sized array with offsets from the centre. The
' angle arithmetic works in degrees, with a full turn being 360, and relies on the imported math
' helpers for sine, cosine, angles and vector transforms.
Imports CyviNor.Mathe
Public Class AS_Circle
#Region "Declarations"
    Private _Radius As Double
    Private _MiddlePoint As AS_Point2d
#End Region
#Region "Konstruktor"
    Public Sub New()
        'Defaultkonstruktor
        _MiddlePoint = New AS_Point2d(0, 0)
    End Sub
    Public Sub New(ByVal pMiddlePointX As Double, ByVal pMiddlePointY As Double, ByVal pRadius As Double)
        _MiddlePoint = New AS_Point2d(pMiddlePointX, pMiddlePointY)
        _Radius = pRadius
    End Sub

#End Region
#Region "Privates"
#End Region
#Region "Endlagerung aufbrechen"
#End Region
#Region "PublicFunctions"
    Public Function AddToPolyline(ByVal pStartVectorNvX As Double, ByVal pStartVectorNvY As Double, ByVal pEndVectorNvX As Double, ByVal pEndVectorNvY As Double, _
                                  ByVal pIsImUhrzeigersinn As Boolean, ByVal pLinesProGrad As Double, ByRef pPolygon As AS_Polyline, ByRef middleX As Double, _
                                  ByRef middleY As Double)
        'Umrechnen, auf ein Norm-Normal-Koordinaten-System
        Dim EndVectorNvX As Double
        Dim EndVectorNvY As Double
        Call TransformVector2d(pStartVectorNvX, pStartVectorNvY, pEndVectorNvX, pEndVectorNvY, EndVectorNvX, EndVectorNvY)

        ' The end direction, re-expressed by the call above, gives the swept angle from the start
        ' direction. A sweep within MatheParallelWinkelToleranz of zero adds no points, leaves
        ' middleX and middleY unchanged, and returns False.
        Dim winkelneugrad As Double = GetAngle(0, 0, EndVectorNvX, EndVectorNvY)
        Dim mgy As Double
        Dim mgx As Double
        Dim theta As Double
        Dim i As Integer
        If Math.Abs(winkelneugrad) > AS_Static.MatheParallelWinkelToleranz Then
            'Prüfen, ob der Winkel negativ ist
            If winkelneugrad < -AS_Static.MatheToleranz Then
                ' Moves a negative sweep into the 0 to 360 range, so -90 becomes 270.
                winkelneugrad += 360
            End If
            Dim SinRichtungY As Double = -1
            'Prüfen, ob im Uhrzeigersinn gegangen werden soll
            If pIsImUhrzeigersinn Then
                ' Clockwise walks the remaining part of the turn, so 90 becomes 270. It also flips
                ' the side of the perpendicular used below.
                winkelneugrad = 360 - winkelneugrad
                SinRichtungY = 1
            End If
            ' The segment count is the sweep times pLinesProGrad, at least 1, rounded to an
            ' Integer. The loop runs from 0 to anzahl inclusive, so 90 degrees at 0.1 lines per
            ' degree gives 9 steps of 10 degrees and 10 points, with both arc ends included.
            Dim anzahl As Integer = Math.Max(1, winkelneugrad * pLinesProGrad)
            Dim SchritteGrad = winkelneugrad / anzahl
            Dim BogenPunkt As AS_Vertex2d
            For i = 0 To anzahl
                theta = i * SchritteGrad
                mgx = Mathe.Cos(theta) * _Radius
                mgy = Mathe.Sin(theta) * _Radius

                ' Each point is the centre plus the cosine part along the start vector plus the
                ' sine part along its perpendicular. With start (1, 0), counterclockwise and theta
                ' 90, the result is the centre plus (0, radius).
                BogenPunkt = New AS_Vertex2d(_MiddlePoint.X + (mgx * pStartVectorNvX) + (mgy * SinRichtungY * pStartVectorNvY), _
                                                 _MiddlePoint.Y + (mgx * pStartVectorNvY) + (mgy * SinRichtungY * -pStartVectorNvX))
                pPolygon.Add(BogenPunkt)
            Next i
            ' The returned middle point lies at half the sweep and uses the same formula.
            theta = winkelneugrad / 2
            mgx = Mathe.Cos(theta) * _Radius
            mgy = Mathe.Sin(theta) * _Radius
            middleX = _MiddlePoint.X + (mgx * pStartVectorNvX) + (mgy * SinRichtungY * pStartVectorNvY)
            middleY = _MiddlePoint.Y + (mgx * pStartVectorNvY) + (mgy * SinRichtungY * -pStartVectorNvX)
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' gibt die punkte des kreises aus. die drehrichtung wird über pIsImUhrzeigersinn festgelegt.
    ''' </summary>
    ''' <param name="pCount">gibt an, wieviele punkte kreiert werden</param>
    ''' <param name="pPointDouble">der output</param>
    ''' <param name="pToleranz">toleranzwert</param>
    ''' <returns>wahr, wenn bei radius größer gleich -toleranz ein kreis erstellt werden kann, ansonsten falsch</returns>
    Public Function GetCirclePoints(ByVal pCount As Double, ByVal pIsImUhrzeigersinn As Boolean, ByRef pPointDouble(,) As Double, ByVal pToleranz As Double)
        ' A zero radius still counts as valid. The results are offsets from the centre, which is
        ' not added, and pPointDouble needs pCount rows and two columns. pCount 0 writes nothing
        ' but still returns True. pCount 4 counterclockwise gives the angles 0, 90, 180 and 270.
        If _Radius >= -pToleranz Then
            Dim i As Integer
            Dim anzahl As Integer = Math.Max(1, pCount)
            Dim theta As Double = 0
            Dim schritte = 360 / anzahl
            If pIsImUhrzeigersinn Then
                schritte *= -1
            End If
            For i = 0 To pCount - 1
                theta = i * schritte
                pPointDouble(i, 0) = Mathe.Cos(theta) * _Radius
                pPointDouble(i, 1) = Mathe.Sin(theta) * _Radius
            Next i
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' gibt die punkte des kreises aus.
    ''' </summary>
    ''' <param name="pCount">gibt an, wieviele punkte kreiert werden</param>
    ''' <param name="pPointDouble">der output</param>
    ''' <param name="pToleranz">toleranzwert</param>
    ''' <returns>wahr, wenn bei radius größer gleich -toleranz ein kreis erstellt werden kann, ansonsten falsch</returns>
    Public Function GetCirclePoints(ByVal pCount As Double, ByVal pStartAngle As Double, ByVal pAngleToAdd As Double, ByRef pPointDouble(,) As Double, ByVal pToleranz As Double)
        If _Radius >= -pToleranz Then
            Dim i As Integer
            Dim anzahl As Integer = Math.Max(1, pCount)
            Dim theta As Double = pStartAngle
            ' The step divides pAngleToAdd by the count, so the end angle itself is never reached.
            ' Start 0, add 90 and count 3 give 0, 30 and 60.
            Dim schritte = pAngleToAdd / anzahl

            For i = 0 To pCount - 1
                pPointDouble(i, 0) = Mathe.Cos(theta) * _Radius
                pPointDouble(i, 1) = Mathe.Sin(theta) * _Radius
                theta += schritte
            Next i
        Else
            Return False
        End If
        Return True
    End Function
#End Region
End Class
