' Stand-in for the early polygon-clipping library that AS_Face_vi.Process uses (Imports clipper).
' Only the members AS_Face_vi calls; the clipping itself is done by the Clipper2 package.
Imports Clipper2Lib

Namespace clipper

    ''' <summary>
    ''' Only intersection and difference exist in this stub. The library's clip type also has union
    ''' and xor.
    ''' </summary>
    Public Enum TClipType
        ctIntersection
        ctDifference
    End Enum
    Public Enum TPolyType
        ptSubject
        ptClip
    End Enum

    ' IsRounded: the edge from this vertex to the next is rounded
    Public Class TDoublePoint
        Public X As Double
        Public Y As Double
        Public IsRounded As Boolean
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal isRounded As Boolean)
            Me.X = x
            Me.Y = y
            Me.IsRounded = isRounded
        End Sub
    End Class

    Public Class TPolygon
        Inherits List(Of TDoublePoint)
        Public IsHole As Boolean
    End Class

    Public Class TClipper
        Private _Subjects As New List(Of List(Of TDoublePoint))
        Private _Clips As New List(Of List(Of TDoublePoint))
        Private _Precision As Integer = 8

        Public Sub Clear()
            _Subjects.Clear()
            _Clips.Clear()
        End Sub

        ' slopePrecision: smallest distance that counts, gives the decimal places of the clip
        Public Function AddPolyPolygon(ByVal polys As List(Of List(Of TDoublePoint)), ByVal polyType As TPolyType, ByVal slopePrecision As Double) As Boolean
            If slopePrecision > 0 Then _Precision = Math.Max(0, Math.Min(8, CInt(Math.Ceiling(-Math.Log10(slopePrecision)))))
            If polyType = TPolyType.ptSubject Then _Subjects.AddRange(polys) Else _Clips.AddRange(polys)
            Return True
        End Function

        ' Even-odd fill: the subjects hold outlines and their holes in one list.
        Public Function Execute(ByVal clipType As TClipType, ByRef solution As List(Of List(Of TDoublePoint)), ByVal reverse As Boolean) As Boolean
            Dim lClipper As New ClipperD(_Precision)
            lClipper.ReverseSolution = reverse
            lClipper.AddSubject(ToPaths(_Subjects))
            lClipper.AddClip(ToPaths(_Clips))
            Dim lResult As New PathsD
            Dim lType As ClipType = If(clipType = TClipType.ctIntersection, Clipper2Lib.ClipType.Intersection, Clipper2Lib.ClipType.Difference)
            If Not lClipper.Execute(lType, FillRule.EvenOdd, lResult) Then Return False
            Dim lTolerance As Double = Math.Pow(10, -_Precision)
            solution.Clear()
            For Each lPath As PathD In lResult
                Dim lPolygon As New TPolygon
                lPolygon.IsHole = (Clipper2Lib.Clipper.Area(lPath) < 0) Xor reverse
                For i As Integer = 0 To lPath.Count - 1
                    Dim lNext As PointD = lPath((i + 1) Mod lPath.Count)
                    lPolygon.Add(New TDoublePoint(lPath(i).x, lPath(i).y, IsRounded(lPath(i), lNext, lTolerance)))
                Next
                solution.Add(lPolygon)
            Next
            Return True
        End Function

        Private Shared Function ToPaths(ByVal pPolys As List(Of List(Of TDoublePoint))) As PathsD
            Dim lPaths As New PathsD
            For Each lPoly As List(Of TDoublePoint) In pPolys
                Dim lPath As New PathD
                For Each lPoint As TDoublePoint In lPoly
                    lPath.Add(New PointD(lPoint.X, lPoint.Y))
                Next
                lPaths.Add(lPath)
            Next
            Return lPaths
        End Function

        ' An output vertex at the place of an input vertex keeps its flag. A vertex made by the clip
        ' takes the flag of the input edge that the output edge leaving it runs along, else False.
        Private Function IsRounded(ByVal pPoint As PointD, ByVal pNext As PointD, ByVal pTolerance As Double) As Boolean
            For Each lPoly As List(Of TDoublePoint) In _Subjects.Concat(_Clips)
                For Each lVertex As TDoublePoint In lPoly
                    If Math.Abs(lVertex.X - pPoint.x) <= pTolerance AndAlso Math.Abs(lVertex.Y - pPoint.y) <= pTolerance Then Return lVertex.IsRounded
                Next
            Next
            For Each lPoly As List(Of TDoublePoint) In _Subjects.Concat(_Clips)
                For i As Integer = 0 To lPoly.Count - 1
                    Dim lA As TDoublePoint = lPoly(i)
                    Dim lB As TDoublePoint = lPoly((i + 1) Mod lPoly.Count)
                    If OnSegment(lA, lB, pPoint, pTolerance) AndAlso OnSegment(lA, lB, pNext, pTolerance) Then Return lA.IsRounded
                Next
            Next
            Return False
        End Function

        Private Shared Function OnSegment(ByVal pA As TDoublePoint, ByVal pB As TDoublePoint, ByVal pP As PointD, ByVal pTolerance As Double) As Boolean
            Dim lDx As Double = pB.X - pA.X
            Dim lDy As Double = pB.Y - pA.Y
            Dim lLength As Double = Math.Sqrt(lDx * lDx + lDy * lDy)
            If lLength <= pTolerance Then Return False
            Dim lAlong As Double = ((pP.x - pA.X) * lDx + (pP.y - pA.Y) * lDy) / lLength
            Dim lAcross As Double = Math.Abs((pP.x - pA.X) * lDy - (pP.y - pA.Y) * lDx) / lLength
            Return lAcross <= pTolerance * 10 AndAlso lAlong >= -pTolerance AndAlso lAlong <= lLength + pTolerance
        End Function
    End Class
End Namespace
