''' <summary>
''' Holds three consecutive 2D points: PrevPoint, MidPoint and NextPoint. Both constructors and the
''' properties set them, and GetVektor reads them. GetVektor derives a direction and a cutter point
''' at MidPoint, returns both through ByRef arguments, and returns True only when
''' Mathe.VektorLaengs2d accepts PrevPoint and NextPoint.
''' </summary>
Public Class AS_FraesSpitze2d
    Private _PrevPoint As AS_Point2d
    Private _MidPoint As AS_Point2d
    Private _NextPoint As AS_Point2d
    Public Property PrevPoint() As AS_Point2d
        Get
            Return _PrevPoint
        End Get
        Set(ByVal value As AS_Point2d)
            _PrevPoint = value
        End Set
    End Property
    Public Property MidPoint() As AS_Point2d
        Get
            Return _MidPoint
        End Get
        Set(ByVal value As AS_Point2d)
            _MidPoint = value
        End Set
    End Property
    Public Property NextPoint() As AS_Point2d
        Get
            Return _NextPoint
        End Get
        Set(ByVal value As AS_Point2d)
            _NextPoint = value
        End Set
    End Property
    Sub New()
        _PrevPoint = New AS_Point2d
        _MidPoint = New AS_Point2d
        _NextPoint = New AS_Point2d
    End Sub

    Sub New(ByVal pPrevPoint As AS_Point2d, ByVal pMidPoint As AS_Point2d, ByVal pNextPoint As AS_Point2d)
        _PrevPoint = pPrevPoint
        _MidPoint = pMidPoint
        _NextPoint = pNextPoint
    End Sub

    Public Function GetVektor(ByVal pIsOutside As Boolean, ByRef pVektor As AS_Vector2d, ByRef pFraesPoint As AS_Point2d, ByVal pFraeserIsVerrundet As Boolean) As Boolean
        Dim pDistanz As Double
        Dim lKorrekturStrecke As Double
        Dim pCosAlpha As Double
        Dim pSinAlpha As Double
        Dim lDistanzNext As Double, lDistanzPrev As Double

        ' These defaults are what the caller gets when the function returns False: direction (0,1)
        ' and a new point with MidPoint's coordinates.
        pVektor = New AS_Vector2d(0, 1)
        pFraesPoint = New AS_Point2d(MidPoint.X, MidPoint.Y)

        If Mathe.VektorLaengs2d(PrevPoint, NextPoint, pCosAlpha, pSinAlpha) Then
            If pIsOutside Then
                ' With (cos, sin) taken from pCosAlpha/pSinAlpha, (-sin, cos) is that vector
                ' turned a quarter turn counter-clockwise, and the inside case uses the opposite
                ' vector.
                pVektor = New AS_Vector2d(-pSinAlpha, pCosAlpha)
            Else
                pVektor = New AS_Vector2d(pSinAlpha, -pCosAlpha)
            End If
            If pFraeserIsVerrundet Then
                pDistanz = 0
            Else
                lDistanzPrev = Mathe.TransformBy(MidPoint, pVektor, PrevPoint)
                lDistanzNext = Mathe.TransformBy(MidPoint, pVektor, NextPoint)
                ' The push distance is the larger TransformBy distance of the two outer points,
                ' clamped at 0, so it is never negative. For example, distances 2 and -1 along
                ' (0,1) move a MidPoint of (5,5) to (5,7). With a rounded cutter the point stays
                ' on MidPoint.
                pDistanz = Math.Max(0, Math.Max(lDistanzNext, lDistanzPrev))
            End If
            If pDistanz > -AS_Static.IdentischToleranz Then
                pFraesPoint = New AS_Point2d(MidPoint.X + pDistanz * pVektor.X, MidPoint.Y + pDistanz * pVektor.Y)
            End If
            Return True
        End If
        Return False
    End Function
End Class
