' Keeps a viewing camera as a coordinate system whose Origin is the target point, with the eye
' placed _EyeDistance along its VektorZ, plus an orthographic half-height and a separate rotation
' pivot. Move, Tilt, Zoom, SetDirection, SetTargetDepth and the fit methods rewrite _TargetKoord,
' _EyeDistance, _OrtoHeight and _DrehPoint. The projection methods read these fields on each call,
' so a projection reflects the last navigation step. Get_glKoordinaten and Get_glLineKoordinaten
' carry world points forward to window pixels, clipping at the near plane. The
' GetKoordFromMousePoint family runs the same screen mapping backwards into a ray and intersects
' it with a plane or a line. ZoomToFit fits a point set in one pass, while ZoomGetVectors followed
' by ZoomSetEyepoint splits the same fit so the caller measures the points in between.
Imports Tao.OpenGl

Public Class AS_glCamera

    ''' <summary>
    ''' Camera frame: Origin is the target, VektorX and VektorY span the view plane used for panning
    ''' and screen mapping, and VektorZ points from the target toward the eye, as EyePoint shows.
    ''' Some methods replace the whole object, which renews the axes, while others assign only
    ''' Origin and keep the axes.
    ''' </summary>
    Private _TargetKoord As AS_CoordinatenSystem
    ''' <summary>
    ''' Eye-to-target distance in world units along VektorZ. EyePoint depends on it in both modes,
    ''' but only the perspective paths of Zoom and ZoomToFit change it; ortho zooming leaves it
    ''' alone.
    ''' </summary>
    Private _EyeDistance As Double = 3
    ''' <summary>
    ''' Half of the visible height in world units for orthographic views. Get_glKoordinaten maps a
    ''' view-plane offset of OrtoHeight to the top edge: with a 600-pixel screen, y = OrtoHeight
    ''' lands at 300 + 300 = 600.
    ''' </summary>
    Private _OrtoHeight As Double = 1

    ''' <summary>OrthoHeight.</summary>
    ''' <value>double</value>
    ''' <returns>double.</returns>
    Property OrtoHeight() As Double
        Get
            Return _OrtoHeight
        End Get
        Set(ByVal value As Double)
            ' No range check here. The ortho projection divides by this value, so zero yields
            ' infinite pixel coordinates, and ZoomToFit and ZoomSetEyepoint floor it at 0.01 when
            ' they set it.
            _OrtoHeight = value
        End Set
    End Property

    ''' <summary>EyeDistance.</summary>
    ''' <value>double</value>
    ''' <returns>double.</returns>
    Property EyeDistance() As Double
        Get
            Return _EyeDistance
        End Get
        Set(ByVal value As Double)
            ' Setting this moves the eye along the current axis at once, because EyePoint is
            ' computed from it. No lower bound applies here, unlike the 0.03 stop in Zoom.
            _EyeDistance = value
        End Set
    End Property

    ''' <summary>TargetKoord.</summary>
    Public ReadOnly Property TargetKoord() As AS_CoordinatenSystem
        Get
            Return _TargetKoord
        End Get
    End Property

    ''' <summary>
    ''' The target is the frame's origin, so this value changes whenever Move, Zoom, ZoomToFit or
    ''' SetTargetDepth shift Origin.
    ''' </summary>
    Public ReadOnly Property TargetPoint() As AS_Point3d
        Get
            Return _TargetKoord.Origin
        End Get
    End Property

    ''' <summary>DrehPoint.</summary>
    Private _DrehPoint As AS_Point3d
    ''' <summary>
    ''' Pivot for Tilt. While it coincides with the target within IdentischToleranz, Tilt orbits the
    ''' target; otherwise Tilt turns eye and target around this point. Move, Zoom, SetDirection and
    ''' the fit methods reset it to the target, and SetTargetDepth sets it to the picked point.
    ''' </summary>
    Public Property DrehPoint() As AS_Point3d
        Get
            Return _DrehPoint
        End Get
        Set(ByVal value As AS_Point3d)
            _DrehPoint = value
        End Set
    End Property

    ''' <summary>EyePoint.</summary>
    Public ReadOnly Property EyePoint() As AS_Point3d
        Get
            ' Recomputed on every read as Origin + _EyeDistance * VektorZ; for example, origin
            ' (0,0,0), VektorZ (0,0,1) and distance 3 give (0,0,3). A read made before replacing
            ' _TargetKoord and one made after it return different points.
            Return New AS_Point3d(_TargetKoord.Origin.X + _EyeDistance * _TargetKoord.VektorZ.X, _TargetKoord.Origin.Y + _EyeDistance * _TargetKoord.VektorZ.Y, _TargetKoord.Origin.Z + _EyeDistance * _TargetKoord.VektorZ.Z)
        End Get
    End Property


    ''' <summary>Konstruktor.</summary>
    Public Sub New()


        ' Default camera: target at the world origin, axes passed explicitly to
        ' AS_CoordinatenSystem, and the eye 3 units out along VektorZ through the field's initial
        ' value.
        _TargetKoord = New AS_CoordinatenSystem(New AS_Vector3d(1, 0.0, 0.0), New AS_Vector3d(0.0, 0.0, -1), New AS_Vector3d(0.0, 1, 0.0), New AS_Point3d(0.0, 0.0, 0.0))

        'Zielkoordinate setzen
        _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)
    End Sub

    ''' <summary>Konstruktor.</summary>
    ''' <param name="pEyeX">pEyeX.</param>
    ''' <param name="pEyeY">pEyeY.</param>
    ''' <param name="pEyeZ">pEyeZ.</param>
    Public Sub New(ByVal pEyeX As Double, ByVal pEyeY As Double, ByVal pEyeZ As Double, ByVal pTargetX As Double, _
                   ByVal pTargetY As Double, ByVal pTargetZ As Double)


        ' Eye and target closer than IdentischToleranz give no viewing direction, so the eye is
        ' replaced by the fixed offset (-4, -5, +2.5) from the target. SetDirection uses the same
        ' fallback.
        If Mathe.Distance3d(pEyeX, pEyeY, pEyeZ, pTargetX, pTargetY, pTargetZ) < AS_Static.IdentischToleranz Then
            pEyeX = pTargetX - 4
            pEyeY = pTargetY - 5
            pEyeZ = pTargetZ + 2.5
        End If


        ' The code relies on the two-point AS_CoordinatenSystem putting its Origin at the second
        ' point, the target. Zoom and Tilt rebuild the frame the same way, and EyePoint then adds
        ' _EyeDistance along VektorZ to reach the eye again.
        _TargetKoord = New AS_CoordinatenSystem(New AS_Point3d(pEyeX, pEyeY, pEyeZ), New AS_Point3d(pTargetX, pTargetY, pTargetZ), AS_Static.MatheToleranz)

        ' The distance is measured from the possibly replaced eye, so EyePoint reproduces that
        ' eye.
        _EyeDistance = Mathe.Distance3d(pEyeX, pEyeY, pEyeZ, pTargetX, pTargetY, pTargetZ)

        'DrehPunkt setzen
        _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)

    End Sub


    ''' <summary>Neuen <see cref="pEyePointArrowDistance">Augpunkt</see> für den <see cref="EyeArrow" /> zurückgeben.</summary>
    ''' <param name="pEyePointArrowDistance">pEyePointArrowDistance.</param>
    ''' <returns>
    '''   <see cref="AS_Point3d" />
    ''' </returns>
    ''' <remarks>Der Augenpunkt für den Eye-Pfeil wird nicht nachgeführt, sondern mit dem Aufruf dieser Methode von der Kamera abgeholt.</remarks>
    Public Function GetEyePointArrow(ByVal pEyePointArrowDistance As Double) As AS_Point3d

        ' Scales VektorZ from the world origin (0,0,0), not from the target, so the result depends
        ' only on the viewing axis. Distance 2 with VektorZ (0,0,1) gives (0,0,2) wherever the
        ' camera sits.
        Return New AS_Point3d(0.0 + pEyePointArrowDistance * _TargetKoord.VektorZ.X, 0.0 + pEyePointArrowDistance * _TargetKoord.VektorZ.Y, 0.0 + pEyePointArrowDistance * _TargetKoord.VektorZ.Z)
    End Function


    ''' <summary>Kamera in Richtung X und Y in der Ansicht verschieben.</summary>
    ''' <param name="X">X.</param>
    ''' <param name="Y">Y.</param>
    Public Sub Move(ByVal X As Double, ByVal Y As Double)

        ' X and Y are world-unit offsets along the view axes. The eye moves with the target
        ' because EyePoint is derived from Origin, and the axes stay unchanged. For example, with
        ' VektorX (1,0,0) and VektorY (0,1,0), Move(2, -1) shifts target and eye by (2, -1, 0).
        Dim verschieX As Double = X
        Dim verschieY As Double = Y

        _TargetKoord.Origin = New AS_Point3d(_TargetKoord.Origin.X + verschieX * _TargetKoord.VektorX.X + verschieY * _TargetKoord.VektorY.X, _TargetKoord.Origin.Y + verschieX * _TargetKoord.VektorX.Y + verschieY * _TargetKoord.VektorY.Y, _TargetKoord.Origin.Z + verschieX * _TargetKoord.VektorX.Z + verschieY * _TargetKoord.VektorY.Z)

        ' Panning drops any separate pivot, so the rotation point follows the new target.
        _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)

    End Sub

    ''' <summary>Distanzwert im gl-System ergibt sich aus der Projektion des Vektors Kamera-Punkt auf den Richtungsvektor der Kamara.</summary>
    Public Function GetDistance(ByVal pPoint As AS_Point3d) As Double

        'Distanzwert nach dem Skalarprodukt holen
        Return Mathe.TransformBy(pPoint, _TargetKoord.VektorZ, EyePoint)

    End Function

    ''' <summary>
    ''' Projects a world point to window pixels: x runs from 0 to H*aspect along VektorX, y from 0
    ''' to H along VektorY, and the view axis lands at the centre. A point closer than the near
    ''' plane returns the marker (0,0,-1), which callers must test before use. pIsOrtho is a Double,
    ''' so any nonzero value selects the ortho branch.
    ''' </summary>
    Function Get_glKoordinaten(ByVal pPoint As AS_Point3d, ByVal pFieldOfView As Double, ByVal pAspectRatio As Double, ByVal pNearPlane As Double, ByVal pScreenHeight As Integer, ByVal pFarPlane As Double, ByVal pIsOrtho As Double) As AS_Point3d
        Dim pX As Double
        Dim pY As Double
        Dim pZ As Double

        Dim pFarBottom As Double
        Dim pFarTop As Double

        ' TransformBy(a, v, b) is the dot product of (b - a) with v, as the written-out line
        ' overload shows, so these are the point's camera-space coordinates. The depth reverses
        ' the operands to give (Eye - P)·VektorZ, which is positive in front of the eye.
        pX = Mathe.TransformBy(EyePoint, _TargetKoord.VektorX, pPoint)
        pY = Mathe.TransformBy(EyePoint, _TargetKoord.VektorY, pPoint)
        pZ = Mathe.TransformBy(pPoint, _TargetKoord.VektorZ, EyePoint)

        ' The tolerance still admits a point lying on the near plane. With near 1, a point at
        ' depth 0.5 is rejected.
        If pZ < pNearPlane - AS_Static.IdentischToleranz Then
            Return New AS_Point3d(0, 0, -1)
        End If

        ' d is the point's depth in near-plane units, and dividing by it is the perspective
        ' shrink: depth 4 with near 1 quarters the offset.
        Dim d As Double = pZ / pNearPlane

        If pIsOrtho Then
            ' Each world unit covers H / (2*OrtoHeight) pixels. With H 600, OrtoHeight 1 and y
            ' 0.5, the result is 300 + 0.5/(2/600) = 450. x is centred on H*aspect/2, and Z stays
            ' the linear depth in this branch.
            pY = pScreenHeight / 2 + pY / (OrtoHeight * 2 / pScreenHeight)
            pX = pScreenHeight * pAspectRatio / 2 + pX / (OrtoHeight * 2 / pScreenHeight)
        Else
            'Ausdehnung berechnen
            Dim ausdehnung As Double
            ' Half-height of the visible near-plane rectangle, so a near-plane offset of
            ' ausdehnung maps to the top edge.
            ausdehnung = pNearPlane * Mathe.Tan(pFieldOfView / 2)

            ' Example: H 600, aspect 1.5, near 1, ausdehnung 1 and camera-space (0.5, 0.25) at
            ' depth 2 give d 2, y = 300 + 0.25/2/1*300 = 337.5 and x = 450 + 0.5/2/1*300 = 525. x
            ' uses the same H/2 scale as y, so a world unit is equally wide in both directions.
            pY = pScreenHeight / 2 + pY / d / ausdehnung * pScreenHeight / 2
            pX = pScreenHeight * pAspectRatio / 2 + pX / d / ausdehnung * (pScreenHeight * 1) / 2

            ' These are the depth terms of a standard OpenGL perspective matrix, -(f+n)/(f-n) and
            ' -2fn/(f-n).
            pFarBottom = -(pFarPlane + pNearPlane) / (pFarPlane - pNearPlane)
            pFarTop = -2 * pFarPlane * pNearPlane / (pFarPlane - pNearPlane)

            ' Yields the negated normalised device depth. With near 1 and far 100, depth 1 gives 1
            ' and depth 100 gives -1.
            pZ = -(pFarBottom * -pZ + pFarTop) / pZ


            ' Maps that value to the 0..1 depth range: depth 1 becomes 0.5 - 1*0.5 = 0 at the near
            ' plane, and depth 100 becomes 0.5 + 0.5 = 1 at the far plane.
            pZ = 0.5 + -pZ * 0.5
        End If


        Return New AS_Point3d(pX, pY, pZ)

    End Function

    ''' <summary>
    ''' Variant for callers that supply the eye point and a precomputed scale, pNearPlaneRel, which
    ''' replaces (H/2)/ausdehnung from the other overload; pNearPlaneRel 300 reproduces its 337.5
    ''' and 525 example. Z comes back as the linear depth, and the same (0,0,-1) marker flags points
    ''' closer than the near plane.
    ''' </summary>
    Function Get_glKoordinaten(ByVal pPoint As AS_Point3d, ByVal pEyePoint As AS_Point3d, ByVal pNearPlaneY As Double, ByVal pAspectRatio As Double, ByVal pNearPlane As Double, ByVal pScreenHeight As Integer, ByVal pNearPlaneRel As Double, ByVal pIsOrtho As Double) As AS_Point3d
        Dim pX As Double
        Dim pY As Double
        Dim pZ As Double

        ' Camera-space coordinates are taken relative to the supplied eye, not EyePoint, though
        ' the axes still come from _TargetKoord.
        pX = Mathe.TransformBy(pEyePoint, _TargetKoord.VektorX, pPoint)
        pY = Mathe.TransformBy(pEyePoint, _TargetKoord.VektorY, pPoint)

        pZ = Mathe.TransformBy(pPoint, _TargetKoord.VektorZ, pEyePoint)

        If pZ < pNearPlane - AS_Static.IdentischToleranz Then
            Return New AS_Point3d(0, 0, -1)
        End If

        Dim d As Double = pZ / pNearPlane

        If pIsOrtho Then
        Else

            ' pNearPlaneRel bundles pixels per near-plane unit, so no tangent is evaluated per
            ' point; ausdehnung 1 with H 600 gives 300.
            pY = pScreenHeight / 2 + pY / d * pNearPlaneRel
            pX = pScreenHeight * pAspectRatio / 2 + pX / d * pNearPlaneRel

        End If


        Return New AS_Point3d(pX, pY, pZ)

    End Function

    ''' <summary>
    ''' Clips a segment against the near plane and projects both ends with the pNearPlaneRel scale.
    ''' It writes pixel ends to pX1..pY2 only when it returns True. It returns False when both ends
    ''' are closer than the near plane, or when the projected bounding box misses the screen
    ''' rectangle 0..H*aspect by 0..H. pEyePoint is passed ByRef but only read.
    ''' </summary>
    Function Get_glLineKoordinaten(ByVal pPoint1 As AS_Point3d, ByVal pPoint2 As AS_Point3d, ByRef pEyePoint As AS_Point3d, ByVal pNearPlaneY As Double, ByVal pAspectRatio As Double, ByVal pNearPlane As Double, ByVal pScreenHeight As Integer, ByVal pNearPlaneRel As Double, ByRef pX1 As Double, ByRef pY1 As Double, ByRef pX2 As Double, ByRef pY2 As Double, ByRef pIsTrimmed1 As Boolean, ByVal pIsTrimmed2 As Boolean) As Boolean

        Dim z1 As Double
        Dim z2 As Double

        ' Depth of each end in front of the eye along the viewing axis, (Eye - P)·VektorZ.
        z1 = Mathe.TransformBy(pPoint1, _TargetKoord.VektorZ, pEyePoint)
        z2 = Mathe.TransformBy(pPoint2, _TargetKoord.VektorZ, pEyePoint)
        'hinter pNearPlane liegende Punkte entfernen

        If z1 > pNearPlane + AS_Static.IdentischToleranz OrElse z2 > pNearPlane + AS_Static.IdentischToleranz Then
            ' At least one end lies beyond the near plane. The trim flags start False and are
            ' raised only when an end actually moves.
            pIsTrimmed1 = False
            pIsTrimmed2 = False
            ' Both ends are beyond the near plane, so neither needs trimming.
            If z1 > pNearPlane + AS_Static.IdentischToleranz AndAlso z2 > pNearPlane + AS_Static.IdentischToleranz Then
                'Linie ist ganz hinter Scheitelfläche
            Else
                ' Near-equal depths would make the interpolation divide by almost zero, so within
                ' tolerance the ends stay where they are.
                If Math.Abs(z2 - z1) > AS_Static.IdentischToleranz Then
                    If z2 > pNearPlane + AS_Static.IdentischToleranz Then
                        pIsTrimmed1 = True
                        ' Point 1 is the near end, so it slides toward point 2 until its depth
                        ' equals the near plane. For z1 0, z2 4 and near 1, lam is (0-1)/(0-4) =
                        ' 0.25, and the depth at that fraction is 0 + 0.25*4 = 1.
                        Dim lam1 As Double = (z1 - pNearPlane) / (z1 - z2)
                        pPoint1 = New AS_Point3d(pPoint1.X + (pPoint2.X - pPoint1.X) * lam1, pPoint1.Y + (pPoint2.Y - pPoint1.Y) * lam1, pPoint1.Z + (pPoint2.Z - pPoint1.Z) * lam1)
                        z1 = pNearPlane
                    Else
                        pIsTrimmed2 = True
                        ' Point 2 is the near end and is moved by lam times (P2 - P1), with lam
                        ' negative. For z1 4, z2 0 and near 1, lam is -0.25, and the new depth is
                        ' 0 - 0.25*(0 - 4) = 1.
                        Dim lam1 As Double = (z2 - pNearPlane) / (z1 - z2)
                        pPoint2 = New AS_Point3d(pPoint2.X + (pPoint2.X - pPoint1.X) * lam1, pPoint2.Y + (pPoint2.Y - pPoint1.Y) * lam1, pPoint2.Z + (pPoint2.Z - pPoint1.Z) * lam1)
                        z2 = pNearPlane
                    End If

                End If
            End If


            Dim dx1 As Double
            Dim dy1 As Double
            Dim dx2 As Double
            Dim dy2 As Double
            Dim d As Double

            Dim u As Double
            Dim v As Double
            Dim w As Double


            ' A trimmed end sits on the near plane, so its d is 1 and it projects at its unscaled
            ' near-plane offset times pNearPlaneRel.
            dx1 = Mathe.TransformBy(pEyePoint, _TargetKoord.VektorX, pPoint1)
            dy1 = Mathe.TransformBy(pEyePoint, _TargetKoord.VektorY, pPoint1)
            d = z1 / pNearPlane
            dy1 = pScreenHeight / 2 + dy1 / d * pNearPlaneRel
            dx1 = pScreenHeight * pAspectRatio / 2 + dx1 / d * pNearPlaneRel

            dx2 = Mathe.TransformBy(pEyePoint, _TargetKoord.VektorX, pPoint2)
            dy2 = Mathe.TransformBy(pEyePoint, _TargetKoord.VektorY, pPoint2)
            d = z2 / pNearPlane
            dy2 = pScreenHeight / 2 + dy2 / d * pNearPlaneRel
            dx2 = pScreenHeight * pAspectRatio / 2 + dx2 / d * pNearPlaneRel

            ' u and v are the lower and upper projected y. The segment is dropped when its whole y
            ' span lies above H or below 0.
            u = dy1
            v = dy2
            If dy2 < dy1 Then
                u = dy2
                v = dy1
            End If

            ' Only the bounding box of the two projected ends is tested, so a diagonal passing
            ' beside a screen corner can still return True.
            If u > pScreenHeight OrElse v < 0 Then
                'außerhalb des sichtbaren Bereiches
                Return False
            End If

            ' d is reused here to hold the larger x, which is tested against 0..H*aspect the same
            ' way.
            w = dx1
            d = dx2
            If dx2 < dx1 Then
                w = dx2
                d = dx1
            End If

            If w > pScreenHeight * pAspectRatio OrElse d < 0.0 Then
                'außerhalb des sichtbaren Bereiches
                Return False
            End If

            ' The outputs are written only on this path; after a False return the caller's
            ' pX1..pY2 keep their old values.
            pX1 = dx1
            pY1 = dy1
            pX2 = dx2
            pY2 = dy2

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Same clipping, projection and screen test as the point-based overload, with every
    ''' TransformBy written out as a dot product on plain doubles. Comparing the two shows that
    ''' TransformBy(a, v, b) equals (b - a)·v.
    ''' </summary>
    Function Get_glLineKoordinaten(ByVal pPoint1X As Double, ByVal pPoint1Y As Double, ByVal pPoint1Z As Double, ByVal pPoint2X As Double, ByVal pPoint2Y As Double, ByVal pPoint2Z As Double, ByVal pEyePointX As Double, ByVal pEyePointY As Double, ByVal pEyePointZ As Double, ByVal pNearPlaneY As Double, ByVal pAspectRatio As Double, ByVal pNearPlane As Double, ByVal pScreenHeight As Integer, ByVal pNearPlaneRel As Double, ByRef pX1 As Double, ByRef pY1 As Double, ByRef pX2 As Double, ByRef pY2 As Double, ByRef pIsTrimmed1 As Boolean, ByVal pIsTrimmed2 As Boolean) As Boolean

        Dim z1 As Double
        Dim z2 As Double


        ' (Eye - P)·VektorZ, the depth in front of the eye, equal to TransformBy(pPoint1, VektorZ,
        ' pEyePoint) in the other overload.
        z1 = (pEyePointX - pPoint1X) * _TargetKoord.VektorZ.X + (pEyePointY - pPoint1Y) * _TargetKoord.VektorZ.Y + (pEyePointZ - pPoint1Z) * _TargetKoord.VektorZ.Z
        z2 = (pEyePointX - pPoint2X) * _TargetKoord.VektorZ.X + (pEyePointY - pPoint2Y) * _TargetKoord.VektorZ.Y + (pEyePointZ - pPoint2Z) * _TargetKoord.VektorZ.Z

        'hinter pNearPlane liegende Punkte entfernen

        If z1 > pNearPlane + AS_Static.IdentischToleranz OrElse z2 > pNearPlane + AS_Static.IdentischToleranz Then
            pIsTrimmed1 = False
            pIsTrimmed2 = False
            If z1 > pNearPlane + AS_Static.IdentischToleranz AndAlso z2 > pNearPlane + AS_Static.IdentischToleranz Then
                'Linie ist ganz hinter Scheitelfläche
            Else

                If Math.Abs(z2 - z1) > AS_Static.IdentischToleranz Then
                    If z2 > pNearPlane + AS_Static.IdentischToleranz Then
                        pIsTrimmed1 = True
                        Dim lam1 As Double = (z1 - pNearPlane) / (z1 - z2)
                        ' The coordinates are ByVal, so the trimmed end changes only inside this
                        ' call. lam follows the same rule as in the other overload.
                        pPoint1X = pPoint1X + (pPoint2X - pPoint1X) * lam1
                        pPoint1Y = pPoint1Y + (pPoint2Y - pPoint1Y) * lam1
                        pPoint1Z = pPoint1Z + (pPoint2Z - pPoint1Z) * lam1
                        z1 = pNearPlane
                    Else
                        pIsTrimmed2 = True
                        Dim lam1 As Double = (z2 - pNearPlane) / (z1 - z2)
                        pPoint2X = pPoint2X + (pPoint2X - pPoint1X) * lam1
                        pPoint2Y = pPoint2Y + (pPoint2Y - pPoint1Y) * lam1
                        pPoint2Z = pPoint2Z + (pPoint2Z - pPoint1Z) * lam1
                        z2 = pNearPlane
                    End If
                End If
            End If

            Dim dx1 As Double
            Dim dy1 As Double
            Dim dx2 As Double
            Dim dy2 As Double
            Dim d As Double

            Dim u As Double
            Dim v As Double
            Dim w As Double

            ' Camera-space x and y of the possibly trimmed first end: (P - Eye)·VektorX and (P -
            ' Eye)·VektorY.
            dx1 = (pPoint1X - pEyePointX) * _TargetKoord.VektorX.X + (pPoint1Y - pEyePointY) * _TargetKoord.VektorX.Y + (pPoint1Z - pEyePointZ) * _TargetKoord.VektorX.Z
            dy1 = (pPoint1X - pEyePointX) * _TargetKoord.VektorY.X + (pPoint1Y - pEyePointY) * _TargetKoord.VektorY.Y + (pPoint1Z - pEyePointZ) * _TargetKoord.VektorY.Z
            d = z1 / pNearPlane
            dy1 = pScreenHeight / 2 + dy1 / d * pNearPlaneRel
            dx1 = pScreenHeight * pAspectRatio / 2 + dx1 / d * pNearPlaneRel

            dx2 = (pPoint2X - pEyePointX) * _TargetKoord.VektorX.X + (pPoint2Y - pEyePointY) * _TargetKoord.VektorX.Y + (pPoint2Z - pEyePointZ) * _TargetKoord.VektorX.Z
            dy2 = (pPoint2X - pEyePointX) * _TargetKoord.VektorY.X + (pPoint2Y - pEyePointY) * _TargetKoord.VektorY.Y + (pPoint2Z - pEyePointZ) * _TargetKoord.VektorY.Z
            d = z2 / pNearPlane
            dy2 = pScreenHeight / 2 + dy2 / d * pNearPlaneRel
            dx2 = pScreenHeight * pAspectRatio / 2 + dx2 / d * pNearPlaneRel

            u = dy1
            v = dy2
            If dy2 < dy1 Then
                u = dy2
                v = dy1
            End If

            If u > pScreenHeight OrElse v < 0 Then
                'außerhalb des sichtbaren Bereiches
                Return False
            End If

            w = dx1
            d = dx2
            If dx2 < dx1 Then
                w = dx2
                d = dx1
            End If

            If w > pScreenHeight * pAspectRatio OrElse d < 0.0 Then
                'außerhalb des sichtbaren Bereiches
                Return False
            End If

            pX1 = dx1
            pY1 = dy1
            pX2 = dx2
            pY2 = dy2

            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Reverses the screen mapping of Get_glKoordinaten. Mouse pixels become near-plane offsets
    ''' (perspective) or world offsets (ortho), a ray is built from them, and the ray is intersected
    ''' with the plane through pCurrPlaneCoord.Origin with normal pCurrPlaneCoord.VektorZ. Mouse y
    ''' must grow along VektorY, as the projected y does. The function returns True only when
    ''' Mathe.KreuzungsPunktEbene reports an intersection.
    ''' </summary>
    Public Function GetKoordFromMousePoint(ByVal pMouseX As Double, _
                                ByVal pMouseY As Double, _
                                ByVal pCurrPlaneCoord As AS_CoordinatenSystem, _
                                ByVal pFieldOfView As Double, _
                                ByVal pAspectRatio As Double, _
                                ByVal pNearPlane As Double, _
                                ByVal pScreenHeight As Integer, _
                                ByRef pResPoint As AS_Point3d, _
                                ByVal pIsOrtho As Boolean) As Boolean

        ' pResPoint starts as (0,0,0), so the ByRef result holds a value before the intersection
        ' helper runs.
        pResPoint = New AS_Point3d(0, 0, 0)


        Dim dy As Double = 0
        Dim dx As Double = 0

        ' Ortho: H/2 pixels correspond to OrtoHeight world units, the inverse of the forward ortho
        ' branch. With H 600 and OrtoHeight 1, mouse y 450 gives (450 - 300)/300 * 1 = 0.5.
        If pIsOrtho Then
            dy = (pMouseY - pScreenHeight / 2) / (pScreenHeight / 2) * OrtoHeight
            dx = (pMouseX - pScreenHeight * pAspectRatio / 2) / (pScreenHeight / 2) * OrtoHeight
        Else
            Dim ausdehnung As Double
            ' Perspective: offsets land on the near plane. The forward example's y of 337.5
            ' becomes (37.5/300)*1 = 0.125, and a ray from the eye through that point reaches y
            ' 0.25 at depth 2, back at the original point.
            ausdehnung = pNearPlane * Mathe.Tan(pFieldOfView / 2)
            dy = (pMouseY - pScreenHeight / 2) / (pScreenHeight / 2) * ausdehnung
            dx = (pMouseX - pScreenHeight * pAspectRatio / 2) / (pScreenHeight / 2) * ausdehnung
        End If

        'Die Screenpos. entsprechend zuweisen
        Dim nearPlanePoint As New AS_Point3d(EyePoint.X + pNearPlane * -_TargetKoord.VektorZ.X _
                                             , EyePoint.Y + pNearPlane * -_TargetKoord.VektorZ.Y _
                                             , EyePoint.Z + pNearPlane * -_TargetKoord.VektorZ.Z)

        ' Mouse point on the near plane: the eye moved near along the viewing direction -VektorZ,
        ' then shifted by dx along VektorX and dy along VektorY.
        Dim viewPoint As New AS_Point3d(nearPlanePoint.X + dx * _TargetKoord.VektorX.X + dy * _TargetKoord.VektorY.X _
                                        , nearPlanePoint.Y + dx * _TargetKoord.VektorX.Y + dy * _TargetKoord.VektorY.Y _
                                        , nearPlanePoint.Z + dx * _TargetKoord.VektorX.Z + dy * _TargetKoord.VektorY.Z)

        'jetzt den Kreuzungspunkt mit der übergebenen Ebene ermitteln
        Dim resVektor_X As Double
        Dim resVektor_Y As Double
        Dim resVektor_Z As Double
        Dim resVektor As AS_Vector3d

        If pIsOrtho Then
            ' Ortho rays are parallel to the viewing axis, so the ray starts at the mouse point
            ' and runs along VektorZ.
            If Mathe.KreuzungsPunktEbene(viewPoint, _TargetKoord.VektorZ, pCurrPlaneCoord.Origin, pCurrPlaneCoord.VektorZ, pResPoint) Then Return True
        Else
            ' Perspective rays run from the eye through the mouse point. The (1,0,0) direction is
            ' kept only if VektorLaengs3d returns False.
            resVektor_X = 1
            resVektor_Y = 0
            resVektor_Z = 0
            resVektor = New AS_Vector3d(resVektor_X, resVektor_Y, resVektor_Z)
            If Mathe.VektorLaengs3d(EyePoint, viewPoint, resVektor_X, resVektor_Y, resVektor_Z, AS_Static.IdentischToleranz) Then
                resVektor = New AS_Vector3d(resVektor_X, resVektor_Y, resVektor_Z)
            End If
            If Mathe.KreuzungsPunktEbene(EyePoint, resVektor, pCurrPlaneCoord.Origin, pCurrPlaneCoord.VektorZ, pResPoint) Then Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Same computation as the overload above, with the target plane given as an origin and a
    ''' normal instead of a coordinate system.
    ''' </summary>
    Public Function GetKoordFromMousePoint(ByVal pMouseX As Double, _
                                ByVal pMouseY As Double, _
                                ByVal pPlaneOrigin As AS_Point3d, _
                                ByVal pPlaneVektorZ As AS_Vector3d, _
                                ByVal pFieldOfView As Double, _
                                ByVal pAspectRatio As Double, _
                                ByVal pNearPlane As Double, _
                                ByVal pScreenHeight As Integer, _
                                ByRef pResPoint As AS_Point3d, _
                                ByVal pIsOrtho As Boolean) As Boolean

        ' Preset result, as in the other overload.
        pResPoint = New AS_Point3d(0, 0, 0)


        Dim dy As Double = 0
        Dim dx As Double = 0

        If pIsOrtho Then
            dy = (pMouseY - pScreenHeight / 2) / (pScreenHeight / 2) * OrtoHeight
            dx = (pMouseX - pScreenHeight * pAspectRatio / 2) / (pScreenHeight / 2) * OrtoHeight
        Else
            Dim ausdehnung As Double
            ausdehnung = pNearPlane * Mathe.Tan(pFieldOfView / 2)
            dy = (pMouseY - pScreenHeight / 2) / (pScreenHeight / 2) * ausdehnung
            dx = (pMouseX - pScreenHeight * pAspectRatio / 2) / (pScreenHeight / 2) * ausdehnung
        End If

        'Die Screenpos. entsprechend zuweisen
        Dim nearPlanePoint As New AS_Point3d(EyePoint.X + pNearPlane * -_TargetKoord.VektorZ.X _
                                             , EyePoint.Y + pNearPlane * -_TargetKoord.VektorZ.Y _
                                             , EyePoint.Z + pNearPlane * -_TargetKoord.VektorZ.Z)

        Dim viewPoint As New AS_Point3d(nearPlanePoint.X + dx * _TargetKoord.VektorX.X + dy * _TargetKoord.VektorY.X _
                                        , nearPlanePoint.Y + dx * _TargetKoord.VektorX.Y + dy * _TargetKoord.VektorY.Y _
                                        , nearPlanePoint.Z + dx * _TargetKoord.VektorX.Z + dy * _TargetKoord.VektorY.Z)

        'jetzt den Kreuzungspunkt mit der übergebenen Ebene ermitteln
        Dim resVektor_X As Double
        Dim resVektor_Y As Double
        Dim resVektor_Z As Double
        Dim resVektor As AS_Vector3d

        If pIsOrtho Then
            If Mathe.KreuzungsPunktEbene(viewPoint, _TargetKoord.VektorZ, pPlaneOrigin, pPlaneVektorZ, pResPoint) Then Return True
        Else
            resVektor_X = 1
            resVektor_Y = 0
            resVektor_Z = 0
            resVektor = New AS_Vector3d(resVektor_X, resVektor_Y, resVektor_Z)
            If Mathe.VektorLaengs3d(EyePoint, viewPoint, resVektor_X, resVektor_Y, resVektor_Z, AS_Static.IdentischToleranz) Then
                resVektor = New AS_Vector3d(resVektor_X, resVektor_Y, resVektor_Z)
            End If
            If Mathe.KreuzungsPunktEbene(EyePoint, resVektor, pPlaneOrigin, pPlaneVektorZ, pResPoint) Then Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Maps a screen position onto the plane through the target that is perpendicular to the
    ''' viewing axis, with no intersection test. Ortho offsets are already world units, and
    ''' perspective near-plane offsets are scaled out to the target distance by similar triangles.
    ''' </summary>
    Public Sub GetKoordFromPoint(ByVal pMouseX As Double, _
                                ByVal pMouseY As Double, _
                                ByVal pFieldOfView As Double, _
                                ByVal pAspectRatio As Double, _
                                ByVal pNearPlane As Double, _
                                ByVal pScreenHeight As Integer, _
                                ByRef pResPoint As AS_Point3d, _
                                ByVal pIsOrtho As Boolean)

        Dim pX As Double = 0
        Dim pY As Double = 0

        If pIsOrtho Then
            pY = (pMouseY - pScreenHeight / 2) / (pScreenHeight / 2) * OrtoHeight
            pX = (pMouseX - pScreenHeight * pAspectRatio / 2) / (pScreenHeight / 2) * OrtoHeight
        Else
            Dim ausdehnung As Double
            ausdehnung = pNearPlane * Mathe.Tan(pFieldOfView / 2)
            pY = (pMouseY - pScreenHeight / 2) / (pScreenHeight / 2) * ausdehnung
            pX = (pMouseX - pScreenHeight * pAspectRatio / 2) / (pScreenHeight / 2) * ausdehnung


            ' The scale is EyeDistance / near: with near 1 and EyeDistance 10, a near-plane offset
            ' of 0.1 becomes 1.0 at the target. If either value is within tolerance of zero, the
            ' near-plane offsets are used unscaled.
            If pNearPlane > AS_Static.IdentischToleranz AndAlso _EyeDistance > AS_Static.IdentischToleranz Then

                pX = pX / (pNearPlane / _EyeDistance)
                pY = pY / (pNearPlane / _EyeDistance)

            End If
        End If

        'Den KoordinatenPunkt ermitteln
        pResPoint = New AS_Point3d(TargetKoord.Origin.X + pX * _TargetKoord.VektorX.X + pY * _TargetKoord.VektorY.X _
                                            , TargetKoord.Origin.Y + pX * _TargetKoord.VektorX.Y + pY * _TargetKoord.VektorY.Y _
                                            , TargetKoord.Origin.Z + pX * _TargetKoord.VektorX.Z + pY * _TargetKoord.VektorY.Z)

    End Sub

    ''' <summary>
    ''' Re-aims the camera from scratch: the eye goes to the negated pX, pY, pZ and the target to
    ''' pTargetX..Z. The coincidence fallback matches the constructor, eye distance and pivot are
    ''' recomputed, and the axes come new from AS_CoordinatenSystem.
    ''' </summary>
    Public Sub SetDirection(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double, _
                             ByVal pTargetX As Double, ByVal pTargetY As Double, ByVal pTargetZ As Double)

        ' Negation: SetDirection(1, 2, 3, 0, 0, 0) places the eye at (-1, -2, -3).
        Dim verschieX As Double = -pX
        Dim verschieY As Double = -pY
        Dim verschieZ As Double = -pZ


        If Mathe.Distance3d(verschieX, verschieY, verschieZ, pTargetX, pTargetY, pTargetZ) < AS_Static.IdentischToleranz Then
            verschieX = pTargetX - 4
            verschieY = pTargetY - 5
            verschieZ = pTargetZ + 2.5
        End If


        _TargetKoord = New AS_CoordinatenSystem(New AS_Point3d(verschieX, verschieY, verschieZ), New AS_Point3d(pTargetX, pTargetY, pTargetZ), AS_Static.MatheToleranz)

        _EyeDistance = Mathe.Distance3d(verschieX, verschieY, verschieZ, pTargetX, pTargetY, pTargetZ)

        'DrehPunkt setzen
        _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)

    End Sub

    ''' <summary>Den Betrachtungswinkel anpassen</summary>
    ''' <param name="pIsTiltangle">Wenn TRUE, werden pDelX und pDelY direkt als Winkel verwendet</param>
    ''' <remarks>Es kann auch um den ursprünglichen Drehpunkt gedreht werden. Dazu muss <paramref name="pUseOriDrehpoint" /> den Wert wahr haben</remarks>
    Public Sub Tilt(ByVal pDelX As Double, ByVal pDelY As Double, ByVal pScreenWith As Double, _
                    ByVal pScreenHeight As Double, ByVal pIsTiltangle As Boolean, ByVal pUseOriDrehpoint As Boolean)
        ' Tilt works in azimuth (angle Z, in the XY plane) and elevation (angle Y) of the viewing
        ' direction, in degrees as the ±90 limits show. It reads the current angles from the axes,
        ' applies the drag, rebuilds a unit view vector and places the eye anew.
        Dim pTiltAngleZ As Double = 0
        Dim pTiltAngleY As Double = 0
        Dim pXY As Double


        Dim dist As Double
        ' Length of VektorZ's horizontal part. Near zero, the camera looks straight up or down,
        ' and the azimuth can only be read from VektorY.
        pXY = Mathe.Distance(0, 0, _TargetKoord.VektorZ.X, _TargetKoord.VektorZ.Y)

        dist = Mathe.Distance3d(_TargetKoord.Origin.X, _TargetKoord.Origin.Y, _TargetKoord.Origin.Z, _DrehPoint.X, _DrehPoint.Y, _DrehPoint.Z)

        ' The camera orbits the target when asked to, or when the pivot still coincides with the
        ' target; otherwise the else branch turns around _DrehPoint.
        If pUseOriDrehpoint OrElse dist < AS_Static.IdentischToleranz Then

            If pXY < AS_Static.IdentischToleranz Then   'Eye liegt senkrecht Unten oder oben
                pTiltAngleZ = Mathe.GetAngle(0, 0, _TargetKoord.VektorY.X, _TargetKoord.VektorY.Y)
                ' VektorZ.Z below zero puts the eye under the target, so the view looks up at +90
                ' and the azimuth comes from the reversed VektorY. Otherwise the elevation is -90.
                If _TargetKoord.VektorZ.Z < 0.0 Then
                    pTiltAngleY = 90.0
                    pTiltAngleZ = Mathe.GetAngle(0, 0, -_TargetKoord.VektorY.X, -_TargetKoord.VektorY.Y)
                Else
                    pTiltAngleY = -90.0
                End If
            Else
                ' Elevation is the angle of (horizontal length, -VektorZ.Z), and azimuth is the
                ' angle of -VektorZ's XY part, both describing the direction from eye to target.
                pTiltAngleY = Mathe.GetAngle(0, 0, pXY, -_TargetKoord.VektorZ.Z)
                pTiltAngleZ = Mathe.GetAngle(0, 0, -_TargetKoord.VektorZ.X, -_TargetKoord.VektorZ.Y)
            End If

            ' With pIsTiltangle the deltas are degrees and are subtracted. No clamp applies in
            ' this mode, so elevation can pass ±90.
            If pIsTiltangle Then
                'Drehwinkel mit pDel-Werte anpassen
                pTiltAngleZ = pTiltAngleZ - pDelX
                pTiltAngleY = pTiltAngleY - pDelY
            Else
                'Drehwinkel ermitteln
                Dim delTiltZDegree As Double = (pDelX / pScreenWith) * 360.0
                ' Pixel drag: a full screen width turns 360 degrees and a full height 240, so 100
                ' px on an 800-px-wide view turns the azimuth by 45 degrees.
                Dim delTiltYDegree As Double = (pDelY / pScreenHeight) * 240.0
                pTiltAngleZ = pTiltAngleZ + delTiltZDegree
                pTiltAngleY = pTiltAngleY + delTiltYDegree
                ' Elevation is held short of ±90 by 200*IdentischToleranz, so the view vector
                ' keeps a horizontal part and the next call takes the ordinary branch above.
                If pTiltAngleY > 90.0 - 200 * AS_Static.IdentischToleranz Then
                    pTiltAngleY = 90.0 - 200 * AS_Static.IdentischToleranz
                End If
                If pTiltAngleY < -90.0 + 200 * AS_Static.IdentischToleranz Then
                    pTiltAngleY = -90.0 + 200 * AS_Static.IdentischToleranz
                End If
            End If

            'Die Viewposition entsprechend setzen
            Dim view_cosY As Double = Mathe.Cos(pTiltAngleY)
            Dim view_sinY As Double = Mathe.Sin(pTiltAngleY)
            Dim view_cosZ As Double = Mathe.Cos(pTiltAngleZ)
            Dim view_sinZ As Double = Mathe.Sin(pTiltAngleZ)

            ' Unit viewing direction from the two angles, since cos²Y(cos²Z + sin²Z) + sin²Y = 1.
            ' For example, Y 0 and Z 90 give (0, 1, 0).
            Dim view_VektorX As Double = view_cosY * view_cosZ
            Dim view_VektorY As Double = view_cosY * view_sinZ
            Dim view_VektorZ As Double = view_sinY
            Dim view_Vektor As New AS_Vector3d(view_VektorX, view_VektorY, view_VektorZ)

            'EyePoint festlegen
            Dim old_EyeX As Double = EyePoint.X
            Dim old_EyeY As Double = EyePoint.Y
            Dim old_EyeZ As Double = EyePoint.Z

            'Eye-Position festlegen
            Dim newView_Point As New AS_Point3d(_TargetKoord.Origin.X + _EyeDistance * -view_Vektor.X, _
                                                _TargetKoord.Origin.Y + _EyeDistance * -view_Vektor.Y, _
                                                _TargetKoord.Origin.Z + _EyeDistance * -view_Vektor.Z)

            ' The eye sits _EyeDistance back from the target against the view vector, and the
            ' frame is rebuilt from that eye toward the unchanged target, so the distance holds
            ' and only the direction turns.
            _TargetKoord = New AS_CoordinatenSystem(newView_Point, _TargetKoord.Origin, AS_Static.MatheToleranz)


            old_EyeX = EyePoint.X
            old_EyeY = EyePoint.Y
            old_EyeZ = EyePoint.Z

        Else    'Drehung um einen sich ändernden Mittelpunkt

            ' Pivot orbit: a temporary frame from the current eye toward _DrehPoint supplies the
            ' angles, and the pivot, not the target, is the centre of rotation.
            Dim neuEyeKoord As New AS_CoordinatenSystem(EyePoint, _DrehPoint, AS_Static.MatheToleranz)

            ' Same angle reading as the target branch, taken from the pivot frame instead of
            ' _TargetKoord.
            pXY = Mathe.Distance(0, 0, neuEyeKoord.VektorZ.X, neuEyeKoord.VektorZ.Y)

            If pXY < AS_Static.IdentischToleranz Then   'Eye liegt senkrecht Unten oder oben
                pTiltAngleZ = Mathe.GetAngle(0, 0, neuEyeKoord.VektorY.X, neuEyeKoord.VektorY.Y)
                If neuEyeKoord.VektorZ.Z < 0.0 Then
                    pTiltAngleY = 90.0
                    pTiltAngleZ = Mathe.GetAngle(0, 0, -neuEyeKoord.VektorY.X, -neuEyeKoord.VektorY.Y)
                Else
                    pTiltAngleY = -90.0
                End If
            Else
                pTiltAngleY = Mathe.GetAngle(0, 0, pXY, -neuEyeKoord.VektorZ.Z)
                pTiltAngleZ = Mathe.GetAngle(0, 0, -neuEyeKoord.VektorZ.X, -neuEyeKoord.VektorZ.Y)
            End If

            ' The same delta and clamp rules as the target branch apply.
            If pIsTiltangle Then
                'Drehwinkel mit pDel-Werte anpassen
                pTiltAngleZ = pTiltAngleZ - pDelX
                pTiltAngleY = pTiltAngleY - pDelY
            Else
                'Drehwinkel ermitteln
                Dim delTiltZDegree As Double = (pDelX / pScreenWith) * 360.0
                Dim delTiltYDegree As Double = (pDelY / pScreenHeight) * 240.0
                pTiltAngleZ = pTiltAngleZ + delTiltZDegree
                pTiltAngleY = pTiltAngleY + delTiltYDegree
                If pTiltAngleY > 90.0 - 200 * AS_Static.IdentischToleranz Then
                    pTiltAngleY = 90.0 - 200 * AS_Static.IdentischToleranz
                End If
                If pTiltAngleY < -90.0 + 200 * AS_Static.IdentischToleranz Then
                    pTiltAngleY = -90.0 + 200 * AS_Static.IdentischToleranz
                End If
            End If

            'Die Viewposition entsprechend setzen
            Dim view_cosY As Double = Mathe.Cos(pTiltAngleY)
            Dim view_sinY As Double = Mathe.Sin(pTiltAngleY)
            Dim view_cosZ As Double = Mathe.Cos(pTiltAngleZ)
            Dim view_sinZ As Double = Mathe.Sin(pTiltAngleZ)

            Dim view_VektorX As Double = view_cosY * view_cosZ
            Dim view_VektorY As Double = view_cosY * view_sinZ
            Dim view_VektorZ As Double = view_sinY
            Dim view_Vektor As New AS_Vector3d(view_VektorX, view_VektorY, view_VektorZ)

            'EyePoint festlegen
            Dim old_EyeX As Double = EyePoint.X
            Dim old_EyeY As Double = EyePoint.Y
            Dim old_EyeZ As Double = EyePoint.Z


            'Eye-Positon festlegen
            Dim tiltEyeDistance As Double = Mathe.TransformBy(neuEyeKoord.Origin, neuEyeKoord.VektorZ, EyePoint)

            ' eyeYAxis_Point lies on the new view direction at the eye's axial distance from the
            ' pivot (tiltEyeDistance). eyeKoord is the frame from that point toward the pivot.
            Dim eyeYAxis_Point As New AS_Point3d(neuEyeKoord.Origin.X + tiltEyeDistance * -view_Vektor.X, _
                                                neuEyeKoord.Origin.Y + tiltEyeDistance * -view_Vektor.Y, _
                                                neuEyeKoord.Origin.Z + tiltEyeDistance * -view_Vektor.Z)


            Dim eyeKoord As New AS_CoordinatenSystem(eyeYAxis_Point, neuEyeKoord.Origin, AS_Static.MatheToleranz)


            Dim relOriPawMitteltKoordU As Double
            Dim relOriPawMitteltKoordV As Double
            Dim relOriPawMitteltKoordW As Double
            ' These are the target's coordinates in the pre-tilt pivot frame: u along VektorX, v
            ' along VektorY and w along VektorZ. The next statement lays the same u, v, w into
            ' eyeKoord, which carries the target along with the turn about the shared pivot
            ' origin.
            relOriPawMitteltKoordU = Mathe.TransformBy(neuEyeKoord.Origin, neuEyeKoord.VektorX, _TargetKoord.Origin)
            relOriPawMitteltKoordV = Mathe.TransformBy(neuEyeKoord.Origin, neuEyeKoord.VektorY, _TargetKoord.Origin)
            relOriPawMitteltKoordW = Mathe.TransformBy(neuEyeKoord.Origin, neuEyeKoord.VektorZ, _TargetKoord.Origin)

            Dim newPawMitteltKoordOrigin As New AS_Point3d(eyeKoord.Origin.X + relOriPawMitteltKoordU * eyeKoord.VektorX.X + relOriPawMitteltKoordV * eyeKoord.VektorY.X + relOriPawMitteltKoordW * eyeKoord.VektorZ.X, _
                                         eyeKoord.Origin.Y + relOriPawMitteltKoordU * eyeKoord.VektorX.Y + relOriPawMitteltKoordV * eyeKoord.VektorY.Y + relOriPawMitteltKoordW * eyeKoord.VektorZ.Y, _
                                         eyeKoord.Origin.Z + relOriPawMitteltKoordU * eyeKoord.VektorX.Z + relOriPawMitteltKoordV * eyeKoord.VektorY.Z + relOriPawMitteltKoordW * eyeKoord.VektorZ.Z)

            ' The same frame-to-frame transfer is applied to eyeYAxis_Point to obtain the new eye
            ' origin.
            relOriPawMitteltKoordU = Mathe.TransformBy(neuEyeKoord.Origin, neuEyeKoord.VektorX, eyeYAxis_Point)
            relOriPawMitteltKoordV = Mathe.TransformBy(neuEyeKoord.Origin, neuEyeKoord.VektorY, eyeYAxis_Point)
            relOriPawMitteltKoordW = Mathe.TransformBy(neuEyeKoord.Origin, neuEyeKoord.VektorZ, eyeYAxis_Point)

            Dim newEyeKoordOrigin As New AS_Point3d(eyeKoord.Origin.X + relOriPawMitteltKoordU * eyeKoord.VektorX.X + relOriPawMitteltKoordV * eyeKoord.VektorY.X + relOriPawMitteltKoordW * eyeKoord.VektorZ.X, _
                                         eyeKoord.Origin.Y + relOriPawMitteltKoordU * eyeKoord.VektorX.Y + relOriPawMitteltKoordV * eyeKoord.VektorY.Y + relOriPawMitteltKoordW * eyeKoord.VektorZ.Y, _
                                         eyeKoord.Origin.Z + relOriPawMitteltKoordU * eyeKoord.VektorX.Z + relOriPawMitteltKoordV * eyeKoord.VektorY.Z + relOriPawMitteltKoordW * eyeKoord.VektorZ.Z)


            ' The camera frame is rebuilt from the transferred eye to the transferred target.
            ' _EyeDistance is not reassigned in this branch.
            _TargetKoord = New AS_CoordinatenSystem(newEyeKoordOrigin, newPawMitteltKoordOrigin, AS_Static.MatheToleranz)


            old_EyeX = EyePoint.X
            old_EyeY = EyePoint.Y
            old_EyeZ = EyePoint.Z
        End If


    End Sub

    ''' <summary>Kamera näher zu oder weiter weg vom <see cref="_TargetKoord" /></summary>
    ''' <param name="pDelta">Positiv = annähern, negativ = rauszoomen</param>
    Public Function Zoom(ByVal pDelta As Integer, ByVal X As Double, ByVal Y As Double, ByVal pIsOrtho As Boolean) As Boolean


        ' Ortho zoom changes only the half-height and pans; the eye distance is untouched.
        If pIsOrtho Then    'OK

            Dim zoomFakt As Double = AS_Static.ScreenZoomFaKtorOrtho

            ' Zooming in multiplies by ScreenZoomFaKtorOrtho while the half-height is above 0.01.
            ' A zero pDelta, or a positive one at or below 0.01, falls through to the division
            ' branch.
            If pDelta > 0 AndAlso _OrtoHeight > 0.01 Then
                _OrtoHeight = _OrtoHeight * zoomFakt

                'die Kamera ausrichten
                Dim verschieX As Double = X
                Dim verschieY As Double = Y

                _TargetKoord.Origin = New AS_Point3d(_TargetKoord.Origin.X + verschieX * _TargetKoord.VektorX.X + verschieY * _TargetKoord.VektorY.X, _
                                                        _TargetKoord.Origin.Y + verschieX * _TargetKoord.VektorX.Y + verschieY * _TargetKoord.VektorY.Y, _
                                                        _TargetKoord.Origin.Z + verschieX * _TargetKoord.VektorX.Z + verschieY * _TargetKoord.VektorY.Z)

                _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)

                Return True

            Else
                ' Divides by the same factor, then applies the same pan along the view axes in
                ' world units as the zoom-in branch, resets the pivot and returns True.
                _OrtoHeight = _OrtoHeight / zoomFakt

                'die Kamera ausrichten
                Dim verschieX As Double = X
                Dim verschieY As Double = Y

                _TargetKoord.Origin = New AS_Point3d(_TargetKoord.Origin.X + verschieX * _TargetKoord.VektorX.X + verschieY * _TargetKoord.VektorY.X, _
                                                        _TargetKoord.Origin.Y + verschieX * _TargetKoord.VektorX.Y + verschieY * _TargetKoord.VektorY.Y, _
                                                        _TargetKoord.Origin.Z + verschieX * _TargetKoord.VektorX.Z + verschieY * _TargetKoord.VektorY.Z)

                _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)

                Return True

            End If

        Else    'ModeBuche

            ' Perspective zoom-in stops at a distance of 0.03, returning False without touching
            ' the camera; pDelta 0 counts as zoom-in here. Zooming out is still allowed.
            If _EyeDistance <= 0.03 AndAlso pDelta >= 0 Then
                Return False
            End If

            ' Each step is one tenth of the current distance: 10 becomes 9 zooming in and 11
            ' zooming out, so in then out gives 9.9 rather than 10.
            Dim zoomFakt As Double = 10

            If pDelta > 0 Then
                'Ist näher ran gegangen
                _EyeDistance = _EyeDistance - _EyeDistance / zoomFakt
            Else
                'Weiter weg
            End If
            ' The pan is scaled by the distance, after it shrinks when zooming in and before it
            ' grows when zooming out, so X and Y act as fractions of the eye distance: X 0.1 at
            ' distance 9 shifts by 0.9.
            Dim verschieX As Double = X * _EyeDistance
            Dim verschieY As Double = Y * _EyeDistance

            If pDelta > 0 Then
            Else
                _EyeDistance = _EyeDistance + _EyeDistance / zoomFakt
            End If

            _TargetKoord.Origin = New AS_Point3d(_TargetKoord.Origin.X + verschieX * _TargetKoord.VektorX.X + verschieY * _TargetKoord.VektorY.X, _
                                                _TargetKoord.Origin.Y + verschieX * _TargetKoord.VektorX.Y + verschieY * _TargetKoord.VektorY.Y, _
                                                _TargetKoord.Origin.Z + verschieX * _TargetKoord.VektorX.Z + verschieY * _TargetKoord.VektorY.Z)

            ' The eye is placed anew along the unchanged VektorZ at the new distance, and the
            ' frame is rebuilt toward the shifted target, which keeps the viewing direction.
            Dim newEyePoint As New AS_Point3d(_TargetKoord.Origin.X + _EyeDistance * _TargetKoord.VektorZ.X, _
                                            _TargetKoord.Origin.Y + _EyeDistance * _TargetKoord.VektorZ.Y, _
                                            _TargetKoord.Origin.Z + _EyeDistance * _TargetKoord.VektorZ.Z)


            _TargetKoord = New AS_CoordinatenSystem(newEyePoint, _TargetKoord.Origin, AS_Static.MatheToleranz)

            _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)

            Return True

        End If

    End Function

    ''' <summary>Kamera näher ran oder weiter weg setzen, so dass gesamte <see cref="AS_Dataset" /> im Drawingfeld angezeigt wird</summary>
    Public Sub ZoomToFit(ByVal pPoints3D As ArrayList, ByVal pFieldOfView As Double, ByVal pAspectRatio As Double, _
                         ByVal pNearPlane As Double, ByVal pScreenHeight As Integer, ByVal pScreenMargin As Integer, _
                         ByVal pFillRatio As Double, ByVal pIsOrtho As Boolean, ByVal pOrthoMargin As Integer)

        ' These hold the point set's reach around the target toward the four screen sides. In
        ' ortho they are maxima of projections onto the view axes; in perspective they are minima
        ' of signed distances to the four margin-reduced frustum side planes.
        Dim showderLeftMax As Double
        Dim showderRightMax As Double
        Dim showderBottomMax As Double
        Dim showderTopMax As Double
        Dim distOriToVek As Double              ' alle Distanzen vom Ursprung zu den einzelnen Orientierungsrichtungen

        Dim pointinFirst As Boolean = False


        showderRightMax = 0
        showderLeftMax = 0
        showderBottomMax = 0
        showderTopMax = 0
        distOriToVek = 0

        If pIsOrtho Then

            ' Ortho directions: down (-VektorY), up, right and left (-VektorX). A point's
            ' projection onto each tells how far it reaches past the target in that direction.
            Dim vekOri As New AS_Vector3d(-_TargetKoord.VektorY.X, -_TargetKoord.VektorY.Y, -_TargetKoord.VektorY.Z)

            Dim vekY As AS_Vector3d = _TargetKoord.VektorY
            Dim vekX As AS_Vector3d = _TargetKoord.VektorX
            Dim vekXOri As New AS_Vector3d(-_TargetKoord.VektorX.X, -_TargetKoord.VektorX.Y, -_TargetKoord.VektorX.Z)

            Dim distOriRight As Double = 0                  '3d-Distanz von Ursprung zum rechten Punkt
            Dim distLeft As Double = 0
            Dim distBottom As Double = 0
            Dim distOriTop As Double = 0                    '3d-Distanz von Ursprung zum oberen Punkt

            pointinFirst = True

            For i As Integer = 0 To pPoints3D.Count - 1

                distOriRight = Mathe.TransformBy(_TargetKoord.Origin, vekX, pPoints3D(i))
                distLeft = Mathe.TransformBy(_TargetKoord.Origin, vekXOri, pPoints3D(i))
                distBottom = Mathe.TransformBy(_TargetKoord.Origin, vekOri, pPoints3D(i))
                distOriTop = Mathe.TransformBy(_TargetKoord.Origin, vekY, pPoints3D(i))

                ' Seeding with the first point lets an extent go negative when all points lie on
                ' one side of the target. An empty list leaves all four extents at 0.
                If pointinFirst Then
                    showderRightMax = distOriRight
                    showderLeftMax = distLeft
                    showderBottomMax = distBottom
                    showderTopMax = distOriTop
                    pointinFirst = False

                Else
                    If distOriRight > showderRightMax Then showderRightMax = distOriRight
                    If distLeft > showderLeftMax Then showderLeftMax = distLeft
                    If distBottom > showderBottomMax Then showderBottomMax = distBottom
                    If distOriTop > showderTopMax Then showderTopMax = distOriTop
                End If
            Next


            ' Margins shrink the usable fraction. With H 600 and margin 30, faktorBreite is 1 -
            ' 30/300 = 0.9 for the height; with aspect 1.5, faktorHoehe is 1 - 30/450 ≈ 0.933 for
            ' the width.
            Dim faktorBreite As Double = 1 - pOrthoMargin / (pScreenHeight / 2)
            Dim faktorHoehe As Double = 1 - pOrthoMargin / (pScreenHeight * pAspectRatio / 2)

            ' These are the full height needed for the vertical spread and the height that the
            ' horizontal spread demands at this aspect ratio. For example, top 2 and bottom 1 give
            ' 3/0.9 ≈ 3.33, and left 1 and right 3 give 4/1.5/0.933 ≈ 2.86.
            Dim ortoheightdY As Double = (showderTopMax + showderBottomMax) / faktorBreite
            Dim ortoheightdX As Double = (showderLeftMax + showderRightMax) / pAspectRatio / faktorHoehe

            Dim ortoheightd As Double = Math.Max(ortoheightdY, ortoheightdX)

            ' Half of the larger demand becomes the half-height, floored at 0.01: 3.33 gives about
            ' 1.67, and an empty list gives 0.01.
            _OrtoHeight = Math.Max(0.01, ortoheightd / 2)

            ' Centres the box on the target: right 3 and left 1 give delX 1, and top 2 and bottom
            ' 1 give delY 0.5.
            Dim delX As Double = -(showderLeftMax - showderRightMax) / 2
            Dim delY As Double = (showderTopMax - showderBottomMax) / 2

            _TargetKoord.Origin = New AS_Point3d(_TargetKoord.Origin.X + delX * _TargetKoord.VektorX.X + delY * _TargetKoord.VektorY.X, _
                                                _TargetKoord.Origin.Y + delX * _TargetKoord.VektorX.Y + delY * _TargetKoord.VektorY.Y, _
                                                _TargetKoord.Origin.Z + delX * _TargetKoord.VektorX.Z + delY * _TargetKoord.VektorY.Z)
            _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)

        Else

            ' With a collapsed eye distance there is nothing to scale, so the camera stays as it
            ' is.
            If _EyeDistance < AS_Static.IdentischToleranz Then
                'Hier schon raus
                Exit Sub
            End If


            ' A fill ratio strictly between 0.5 and 1 widens the margin by half the unused height:
            ' H 600 with fill 0.8 adds 60 px. The sum is stored back into the Integer parameter,
            ' so it is rounded.
            If pFillRatio >= 1 OrElse pFillRatio <= 0.5 Then
            Else

                Dim freeScreen As Double = pScreenHeight - pScreenHeight * pFillRatio
                pScreenMargin = pScreenMargin + freeScreen / 2
            End If

            ' Same margin factors as the ortho branch, for height (faktorY) and width (faktorX).
            Dim faktorY As Double = 1 - pScreenMargin / (pScreenHeight / 2)
            Dim faktorX As Double = 1 - pScreenMargin / (pScreenHeight * pAspectRatio / 2)

            Dim cosY As Double = Mathe.Cos(pFieldOfView / 2)
            Dim sinY As Double = Mathe.Sin(pFieldOfView / 2)

            Dim cosX As Double
            Dim sinX As Double

            ' fovY holds the margin-reduced horizontal opening, twice the arctangent of tan(fov/2)
            ' * aspect * faktorX, and its half-angle feeds cosX and sinX. fovX below holds the
            ' vertical opening from tan(fov/2) * faktorY and feeds cosY and sinY.
            Dim fovY As Double = (Mathe.Atn(sinY * pAspectRatio * faktorX / cosY)) * 2
            cosX = Mathe.Cos(fovY / 2)
            sinX = Mathe.Sin(fovY / 2)

            Dim fovX As Double = (Mathe.Atn(sinY * faktorY / cosY)) * 2
            cosY = Mathe.Cos(fovX / 2)
            sinY = Mathe.Sin(fovX / 2)

            Dim eyeVektorBottom As AS_Point3d = Nothing
            Dim eyeVektorRight As AS_Vector3d = Nothing
            Dim upVekRight As AS_Vector3d = Nothing
            Dim upVekBottom As AS_Vector3d = Nothing

            '2. Suche max. SichtDistanz
            Dim x As Double = 0
            Dim y As Double = 0
            Dim z As Double = 0

            Dim distance As Double
            pointinFirst = True
            ' One pass per frustum side. Cases 0 and 1 tilt the viewing direction -VektorZ by the
            ' horizontal half-angle toward -VektorX and +VektorX; cases 2 and 3 tilt it by the
            ' vertical half-angle toward -VektorY and +VektorY.
            For j1 As Integer = 0 To 3

                Select Case j1

                    Case 0  'Sichtvektoren nach Oben
                        eyeVektorBottom = New AS_Point3d(cosX * -_TargetKoord.VektorZ.X + sinX * -_TargetKoord.VektorX.X, cosX * -_TargetKoord.VektorZ.Y + sinX * -_TargetKoord.VektorX.Y, cosX * -_TargetKoord.VektorZ.Z + sinX * -_TargetKoord.VektorX.Z)
                        upVekRight = New AS_Vector3d(-_TargetKoord.VektorY.X, -_TargetKoord.VektorY.Y, -_TargetKoord.VektorY.Z)

                    Case 1  'Unten
                        eyeVektorBottom = New AS_Point3d(cosX * -_TargetKoord.VektorZ.X + sinX * _TargetKoord.VektorX.X, cosX * -_TargetKoord.VektorZ.Y + sinX * _TargetKoord.VektorX.Y, cosX * -_TargetKoord.VektorZ.Z + sinX * _TargetKoord.VektorX.Z)
                        upVekRight = _TargetKoord.VektorY

                    Case 2  'nach Rechts
                        eyeVektorBottom = New AS_Point3d(cosY * -_TargetKoord.VektorZ.X + sinY * -_TargetKoord.VektorY.X, cosY * -_TargetKoord.VektorZ.Y + sinY * -_TargetKoord.VektorY.Y, cosY * -_TargetKoord.VektorZ.Z + sinY * -_TargetKoord.VektorY.Z)
                        upVekRight = _TargetKoord.VektorX

                    Case 3  'nach links
                        eyeVektorBottom = New AS_Point3d(cosY * -_TargetKoord.VektorZ.X + sinY * _TargetKoord.VektorY.X, cosY * -_TargetKoord.VektorZ.Y + sinY * _TargetKoord.VektorY.Y, cosY * -_TargetKoord.VektorZ.Z + sinY * _TargetKoord.VektorY.Z)
                        upVekRight = New AS_Vector3d(-_TargetKoord.VektorX.X, -_TargetKoord.VektorX.Y, -_TargetKoord.VektorX.Z)

                End Select

                Dim vekKoord As New AS_CoordinatenSystem(New AS_Point3d(0, 0, 0), eyeVektorBottom, AS_Static.MatheToleranz)

                ' GetNormalVektor, given the tilted direction, the origin and the paired screen
                ' axis, returns the side plane's normal in x, y, z. Only a zero return updates
                ' eyeVektorRight.
                Dim rueckValue As Integer = Mathe.GetNormalVektor(eyeVektorBottom.X, eyeVektorBottom.Y, eyeVektorBottom.Z, 0, 0, 0, upVekRight.X, upVekRight.Y, upVekRight.Z, x, y, z, AS_Static.IdentischToleranz)
                If rueckValue = 0 Then
                    eyeVektorRight = New AS_Vector3d(x, y, z)
                End If

                pointinFirst = True
                ' Takes the minimum over all points of (P - target)·normal, so the point that
                ' reaches furthest toward that side decides the extent.
                For i As Integer = 0 To pPoints3D.Count - 1

                    Dim movePoint3D As AS_Point3d = pPoints3D(i)

                    'übertrage zunächst den Punkt relativ zum neuen Orign
                    distance = Mathe.TransformBy(_TargetKoord.Origin, eyeVektorRight, movePoint3D)

                    If pointinFirst Then
                        distOriToVek = distance
                        pointinFirst = False
                    Else
                        If distance < distOriToVek Then distOriToVek = distance
                    End If

                Next

                ' Results are stored by side: case 0 into showderRightMax, 1 into Left, 2 into
                ' Bottom and 3 into Top. ZoomSetEyepoint receives the same four as distanceMinX,
                ' distanceMaxX, distanceMinY and distanceMaxY.
                Select Case j1

                    Case 0  'Sichtvektoren nach Oben
                        showderRightMax = distOriToVek

                    Case 1  'Unten
                        showderLeftMax = distOriToVek

                    Case 2  'nach Rechts
                        showderBottomMax = distOriToVek

                    Case 3  'nach links
                        showderTopMax = distOriToVek

                End Select
            Next

            Dim kreuzSchnitt As New AS_Point2d(0, 0)
            ' In the vertical section, two lines run along the frustum edge directions (cosY,
            ' ∓sinY), each moved off by one side's distance along its perpendicular. Their
            ' crossing's Y component becomes the target's shift along VektorY.
            Dim d2d1 As New AS_Point2d(showderTopMax * -sinY, showderTopMax * -cosY)
            Dim d2v1 As New AS_Point2d(-showderBottomMax * sinY, showderBottomMax * cosY)
            If Mathe.KreuzungsPunkt2d(d2d1, New AS_Vector2d(cosY, -sinY), d2v1, New AS_Vector2d(cosY, sinY), kreuzSchnitt) Then


                Dim kreuzSchnittI As New AS_Point2d(0, 0)
                Dim d2dI As New AS_Point2d(showderLeftMax * -sinX, showderLeftMax * -cosX)
                Dim d2dI1 As New AS_Point2d(-showderRightMax * sinX, showderRightMax * cosX)

                ' The horizontal section repeats this with Left, Right, cosX and sinX. The camera
                ' changes only when both crossings exist.
                If Mathe.KreuzungsPunkt2d(d2dI, New AS_Vector2d(cosX, -sinX), d2dI1, New AS_Vector2d(cosX, sinX), kreuzSchnittI) Then

                    ' The target moves by the horizontal crossing's Y along VektorX and the
                    ' vertical crossing's Y along VektorY, and the pivot follows.
                    _TargetKoord.Origin = New AS_Point3d(_TargetKoord.Origin.X + kreuzSchnittI.Y * _TargetKoord.VektorX.X + kreuzSchnitt.Y * _TargetKoord.VektorY.X, _
                                            _TargetKoord.Origin.Y + kreuzSchnittI.Y * _TargetKoord.VektorX.Y + kreuzSchnitt.Y * _TargetKoord.VektorY.Y, _
                                            _TargetKoord.Origin.Z + kreuzSchnittI.Y * _TargetKoord.VektorX.Z + kreuzSchnitt.Y * _TargetKoord.VektorY.Z)

                    'DrehPunkt setzen
                    _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)

                    ' The spread across each section is divided by the half-angle cosine and
                    ' compared with the full near-plane height, 2*near*tan(fov/2). The eye
                    ' distance becomes the larger of the two demands, after scaling by the margin
                    ' factors and, for the width, by the aspect ratio.
                    Dim zoomfaktorX As Double = (-showderLeftMax - showderRightMax) / cosX
                    Dim zoomfaktorY As Double = (-showderTopMax - showderBottomMax) / cosY

                    Dim zoomheight As Double = pNearPlane * Mathe.Tan(pFieldOfView / 2) * 2

                    Dim dEye_1 As Double = zoomfaktorX / zoomheight * pNearPlane / (pAspectRatio * faktorX)
                    Dim dEye_2 As Double = zoomfaktorY / zoomheight * pNearPlane / faktorY

                    'Hiermit den Zoomfaktor setzen
                    _EyeDistance = Math.Max(dEye_1, dEye_2)

                End If
            End If

        End If

    End Sub


    ''' <summary>Die Kameraparameter errechnen.</summary>
    ''' <param name="pFieldOfView">pFieldOfView.</param>
    ''' <param name="pAspectRatio">pAspectRatio.</param>
    ''' <param name="pNearPlane">pNearPlane.</param>
    ''' <param name="pScreenHeight">pScreenHeight.</param>
    ''' <param name="pScreenMargin">pScreenMargin.</param>
    ''' <param name="pFillRatio">pFillRatio.</param>
    Public Function ZoomGetVectors(ByVal pFieldOfView As Double, _
                         ByVal pAspectRatio As Double, _
                         ByVal pNearPlane As Double, _
                         ByVal pScreenHeight As Integer, _
                         ByVal pScreenMargin As Integer, _
                         ByVal pFillRatio As Double, _
                         ByRef pVek0_X As Double, _
                         ByRef pVek0_Y As Double, _
                         ByRef pVek0_Z As Double, _
                         ByRef pVek1_X As Double, _
                         ByRef pVek1_Y As Double, _
                         ByRef pVek1_Z As Double, _
                         ByRef pVek2_X As Double, _
                         ByRef pVek2_Y As Double, _
                         ByRef pVek2_Z As Double, _
                         ByRef pVek3_X As Double, _
                         ByRef pVek3_Y As Double, _
                         ByRef pVek3_Z As Double, _
                         ByRef pTarget_X As Double, _
                         ByRef pTarget_Y As Double, _
                         ByRef pTarget_Z As Double)

        ' Returns the four side-plane normals that ZoomToFit measures against, plus the target, so
        ' a caller can compute the extents itself and pass them to ZoomSetEyepoint. It returns
        ' False at once when the eye distance has collapsed.
        If _EyeDistance < AS_Static.IdentischToleranz Then
            Return False
        End If

        ' The target is written before the later checks, so it is set whenever the first guard
        ' passes.
        pTarget_X = _TargetKoord.Origin.X
        pTarget_Y = _TargetKoord.Origin.Y
        pTarget_Z = _TargetKoord.Origin.Z

        ' Margin and opening angles are computed as in ZoomToFit's perspective branch; both must
        ' change together for ZoomSetEyepoint to reproduce ZoomToFit.
        If pFillRatio >= 1 OrElse pFillRatio <= 0.5 Then
        Else

            Dim freeScreen As Double = pScreenHeight - pScreenHeight * pFillRatio
            pScreenMargin = pScreenMargin + freeScreen / 2
        End If

        Dim faktorY As Double = 1 - pScreenMargin / (pScreenHeight / 2)
        Dim faktorX As Double = 1 - pScreenMargin / (pScreenHeight * pAspectRatio / 2)

        Dim cosY As Double = Mathe.Cos(pFieldOfView / 2)
        Dim sinY As Double = Mathe.Sin(pFieldOfView / 2)

        Dim cosX As Double
        Dim sinX As Double


        Dim fovY As Double = (Mathe.Atn(sinY * pAspectRatio * faktorX / cosY)) * 2
        cosX = Mathe.Cos(fovY / 2)
        sinX = Mathe.Sin(fovY / 2)

        Dim fovX As Double = (Mathe.Atn(sinY * faktorY / cosY)) * 2
        cosY = Mathe.Cos(fovX / 2)
        sinY = Mathe.Sin(fovX / 2)


        Dim eyeVektorBottom As AS_Point3d = Nothing
        Dim upVekRight As AS_Vector3d = Nothing
        Dim eyeVektorRight As AS_Vector3d = Nothing
        Dim upVekBottom As AS_Vector3d = Nothing

        Dim x As Double = 0
        Dim y As Double = 0
        Dim z As Double = 0

        Dim zaehler As Integer = 0

        For j1 As Integer = 0 To 3

            Select Case j1

                Case 0  'Sichtvektoren nach Oben
                    eyeVektorBottom = New AS_Point3d(cosX * -_TargetKoord.VektorZ.X + sinX * -_TargetKoord.VektorX.X, cosX * -_TargetKoord.VektorZ.Y + sinX * -_TargetKoord.VektorX.Y, cosX * -_TargetKoord.VektorZ.Z + sinX * -_TargetKoord.VektorX.Z)
                    upVekRight = New AS_Vector3d(-_TargetKoord.VektorY.X, -_TargetKoord.VektorY.Y, -_TargetKoord.VektorY.Z)

                Case 1  'Unten
                    eyeVektorBottom = New AS_Point3d(cosX * -_TargetKoord.VektorZ.X + sinX * _TargetKoord.VektorX.X, cosX * -_TargetKoord.VektorZ.Y + sinX * _TargetKoord.VektorX.Y, cosX * -_TargetKoord.VektorZ.Z + sinX * _TargetKoord.VektorX.Z)
                    upVekRight = _TargetKoord.VektorY

                Case 2  'nach Rechts
                    eyeVektorBottom = New AS_Point3d(cosY * -_TargetKoord.VektorZ.X + sinY * -_TargetKoord.VektorY.X, cosY * -_TargetKoord.VektorZ.Y + sinY * -_TargetKoord.VektorY.Y, cosY * -_TargetKoord.VektorZ.Z + sinY * -_TargetKoord.VektorY.Z)
                    upVekRight = _TargetKoord.VektorX

                Case 3  'nach links
                    eyeVektorBottom = New AS_Point3d(cosY * -_TargetKoord.VektorZ.X + sinY * _TargetKoord.VektorY.X, cosY * -_TargetKoord.VektorZ.Y + sinY * _TargetKoord.VektorY.Y, cosY * -_TargetKoord.VektorZ.Z + sinY * _TargetKoord.VektorY.Z)
                    upVekRight = New AS_Vector3d(-_TargetKoord.VektorX.X, -_TargetKoord.VektorX.Y, -_TargetKoord.VektorX.Z)

            End Select

            ' Only sides whose normal was computed are written and counted; a failed side leaves
            ' the caller's outputs unchanged.
            If Mathe.GetNormalVektor(eyeVektorBottom.X, eyeVektorBottom.Y, eyeVektorBottom.Z, 0, 0, 0, upVekRight.X, upVekRight.Y, upVekRight.Z, x, y, z, AS_Static.IdentischToleranz) = 0 Then

                zaehler = zaehler + 1

                Select Case j1

                    Case 0  ' oberen Vektor
                        pVek0_X = x
                        pVek0_Y = y
                        pVek0_Z = z

                    Case 1      ' unteren Vektor
                        pVek1_X = x
                        pVek1_Y = y
                        pVek1_Z = z

                    Case 2  'nach Rechts
                        pVek2_X = x
                        pVek2_Y = y
                        pVek2_Z = z

                    Case 3  'nach links
                        pVek3_X = x
                        pVek3_Y = y
                        pVek3_Z = z

                End Select
            End If

        Next


        ' Returns False unless all four normals were produced, even though the successful ones are
        ' already written.
        If zaehler < 4 Then
            Return False
        End If


        Return True

    End Function

    ''' <summary>
    ''' Second half of the split fit. It takes the four extents measured against ZoomGetVectors'
    ''' normals (or, in ortho, along the view axes) and applies ZoomToFit's placement and sizing.
    ''' distanceMaxX and distanceMinX take the roles of left and right, and distanceMaxY and
    ''' distanceMinY those of top and bottom.
    ''' </summary>
    Public Function ZoomSetEyepoint(ByVal distanceMinX As Double, _
                                    ByVal distanceMaxX As Double, _
                                    ByVal distanceMinY As Double, _
                                    ByVal distanceMaxY As Double, _
                                    ByVal pFieldOfView As Double, _
                                    ByVal pAspectRatio As Double, _
                                    ByVal pNearPlane As Double, _
                                    ByVal pScreenHeight As Integer, _
                                    ByVal pScreenMargin As Integer, _
                                    ByVal pFillRatio As Double, _
                                    ByVal pIsOrtho As Boolean, _
                                    ByVal pOrthoMargin As Integer) As Boolean


        ' Ortho needs only axis extents: the same margin factors, 0.01 floor and centring as
        ' ZoomToFit, and it always returns True.
        If pIsOrtho Then    'OK

            Dim faktorBreite As Double = 1 - pOrthoMargin / (pScreenHeight / 2)
            Dim faktorHoehe As Double = 1 - pOrthoMargin / (pScreenHeight * pAspectRatio / 2)

            Dim ortoheightdY As Double = (distanceMaxY + distanceMinY) / faktorBreite
            Dim ortoheightdX As Double = (distanceMaxX + distanceMinX) / pAspectRatio / faktorHoehe

            Dim ortoheightd As Double = Math.Max(ortoheightdY, ortoheightdX)

            _OrtoHeight = Math.Max(0.01, ortoheightd / 2)

            Dim delX As Double = -(distanceMaxX - distanceMinX) / 2
            Dim delY As Double = (distanceMaxY - distanceMinY) / 2

            _TargetKoord.Origin = New AS_Point3d(_TargetKoord.Origin.X + delX * _TargetKoord.VektorX.X + delY * _TargetKoord.VektorY.X, _
                                                _TargetKoord.Origin.Y + delX * _TargetKoord.VektorX.Y + delY * _TargetKoord.VektorY.Y, _
                                                _TargetKoord.Origin.Z + delX * _TargetKoord.VektorX.Z + delY * _TargetKoord.VektorY.Z)
            _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)

            Return True

        Else    'ModeBuche

            ' Same fill-ratio margin widening and Integer rounding as ZoomToFit.
            If pFillRatio >= 1 OrElse pFillRatio <= 0.5 Then
            Else
                Dim freeScreen As Double = pScreenHeight - pScreenHeight * pFillRatio
                pScreenMargin = pScreenMargin + freeScreen / 2
            End If

            Dim faktorY As Double = 1 - pScreenMargin / (pScreenHeight / 2)
            Dim faktorX As Double = 1 - pScreenMargin / (pScreenHeight * pAspectRatio / 2)

            Dim cosY As Double = Mathe.Cos(pFieldOfView / 2)
            Dim sinY As Double = Mathe.Sin(pFieldOfView / 2)

            Dim cosX As Double
            Dim sinX As Double

            Dim fovY As Double = (Mathe.Atn(sinY * pAspectRatio * faktorX / cosY)) * 2
            cosX = Mathe.Cos(fovY / 2)
            sinX = Mathe.Sin(fovY / 2)

            Dim fovX As Double = (Mathe.Atn(sinY * faktorY / cosY)) * 2
            cosY = Mathe.Cos(fovX / 2)
            sinY = Mathe.Sin(fovX / 2)


            ' Same two section crossings as ZoomToFit; target, pivot and eye distance change only
            ' when both succeed.
            Dim kreuzSchnitt As New AS_Point2d(0, 0)
            Dim d2d1 As New AS_Point2d(distanceMaxY * -sinY, distanceMaxY * -cosY)
            Dim d2v1 As New AS_Point2d(-distanceMinY * sinY, distanceMinY * cosY)
            If Mathe.KreuzungsPunkt2d(d2d1, New AS_Vector2d(cosY, -sinY), d2v1, New AS_Vector2d(cosY, sinY), kreuzSchnitt) Then


                Dim kreuzSchnittI As New AS_Point2d(0, 0)
                Dim d2dI As New AS_Point2d(distanceMaxX * -sinX, distanceMaxX * -cosX)
                Dim d2dI1 As New AS_Point2d(-distanceMinX * sinX, distanceMinX * cosX)

                If Mathe.KreuzungsPunkt2d(d2dI, New AS_Vector2d(cosX, -sinX), d2dI1, New AS_Vector2d(cosX, sinX), kreuzSchnittI) Then

                    _TargetKoord.Origin = New AS_Point3d(_TargetKoord.Origin.X + kreuzSchnittI.Y * _TargetKoord.VektorX.X + kreuzSchnitt.Y * _TargetKoord.VektorY.X, _
                                            _TargetKoord.Origin.Y + kreuzSchnittI.Y * _TargetKoord.VektorX.Y + kreuzSchnitt.Y * _TargetKoord.VektorY.Y, _
                                            _TargetKoord.Origin.Z + kreuzSchnittI.Y * _TargetKoord.VektorX.Z + kreuzSchnitt.Y * _TargetKoord.VektorY.Z)

                    'DrehPunkt setzen
                    _DrehPoint = New AS_Point3d(_TargetKoord.Origin.X, TargetKoord.Origin.Y, TargetKoord.Origin.Z)

                    Dim zoomfaktorX As Double = (-distanceMaxX - distanceMinX) / cosX
                    Dim zoomfaktorY As Double = (-distanceMaxY - distanceMinY) / cosY

                    Dim zoomheight As Double = pNearPlane * Mathe.Tan(pFieldOfView / 2) * 2

                    Dim dEye_1 As Double = zoomfaktorX / zoomheight * pNearPlane / (pAspectRatio * faktorX)
                    Dim dEye_2 As Double = zoomfaktorY / zoomheight * pNearPlane / faktorY

                    'Hiermit den Zoomfaktor setzen
                    _EyeDistance = Math.Max(dEye_1, dEye_2)
                    Return True
                End If
            End If

            ' Reached when either crossing cannot be formed; by then the camera has not been
            ' changed.
            Return False
        End If

    End Function

    ''' <summary>
    ''' Appends to points3D the four corners of the margin-reduced visible rectangle, placed on the
    ''' near plane in the order (+x,+y), (+x,-y), (-x,-y), (-x,+y) along VektorX and VektorY. Ortho
    ''' half-sizes come from OrtoHeight and perspective ones from the near-plane half-height, both
    ''' reduced by the margin factors.
    ''' </summary>
    Public Sub GetViewEckPoints(ByVal points3D As ArrayList, ByVal pFieldOfView As Double, ByVal pAspectRatio As Double, _
                                ByVal pNearPlane As Double, ByVal pScreenMargin As Integer, _
                                ByVal pFillRatio As Double, ByVal pScreenHeight As Double, _
                                ByVal pIsOrtho As Boolean, _
                                ByVal pOrthoMargin As Integer)
        'ist nur für den Crestron-Client


        Dim newPoint3D As AS_Point3d
        Dim ausdehnung As Double = 0
        Dim ausdehnungX As Double = 0

        If pIsOrtho Then
            Dim faktorBreite As Double = 1 - pOrthoMargin / (pScreenHeight / 2)
            Dim faktorHoehe As Double = 1 - pOrthoMargin / (pScreenHeight * pAspectRatio / 2)

            ' Ortho half-sizes in world units: OrtoHeight 1, H 600 and margin 30 give 0.9 high and
            ' 1*1.5*0.933 ≈ 1.4 wide, still placed at the near-plane distance.
            ausdehnung = _OrtoHeight * faktorBreite
            ausdehnungX = _OrtoHeight * pAspectRatio * faktorHoehe
        Else
            If pFillRatio >= 1 OrElse pFillRatio <= 0.5 Then
            Else
                Dim freeScreen As Double = pScreenHeight - pScreenHeight * pFillRatio
                pScreenMargin = pScreenMargin + freeScreen / 2
            End If

            Dim faktorY As Double = 1 - pScreenMargin / (pScreenHeight / 2)
            Dim faktorX As Double = 1 - pScreenMargin / (pScreenHeight * pAspectRatio / 2)

            ' Perspective half-sizes on the near plane: with near 1, tan(fov/2) 1 and faktorY 0.9,
            ' the half-height is 0.9.
            ausdehnung = pNearPlane * Mathe.Tan(pFieldOfView / 2) * faktorY
            ausdehnungX = pNearPlane * Mathe.Tan(pFieldOfView / 2) * pAspectRatio * faktorX
        End If

        Dim nearPlanePoint As New AS_Point3d(EyePoint.X + pNearPlane * -_TargetKoord.VektorZ.X _
                                             , EyePoint.Y + pNearPlane * -_TargetKoord.VektorZ.Y _
                                             , EyePoint.Z + pNearPlane * -_TargetKoord.VektorZ.Z)

        'Hier vier udm PUnkte auf der NearPlane errechnen
        newPoint3D = New AS_Point3d(nearPlanePoint.X + ausdehnungX * _TargetKoord.VektorX.X + ausdehnung * _TargetKoord.VektorY.X, nearPlanePoint.Y + ausdehnungX * _TargetKoord.VektorX.Y + ausdehnung * _TargetKoord.VektorY.Y, nearPlanePoint.Z + ausdehnungX * _TargetKoord.VektorX.Z + ausdehnung * _TargetKoord.VektorY.Z)
        ' The list is appended to, not cleared, so repeated calls accumulate corners.
        points3D.Add(newPoint3D)
        newPoint3D = New AS_Point3d(nearPlanePoint.X + ausdehnungX * _TargetKoord.VektorX.X - ausdehnung * _TargetKoord.VektorY.X, nearPlanePoint.Y + ausdehnungX * _TargetKoord.VektorX.Y - ausdehnung * _TargetKoord.VektorY.Y, nearPlanePoint.Z + ausdehnungX * _TargetKoord.VektorX.Z - ausdehnung * _TargetKoord.VektorY.Z)
        points3D.Add(newPoint3D)
        newPoint3D = New AS_Point3d(nearPlanePoint.X - ausdehnungX * _TargetKoord.VektorX.X - ausdehnung * _TargetKoord.VektorY.X, nearPlanePoint.Y - ausdehnungX * _TargetKoord.VektorX.Y - ausdehnung * _TargetKoord.VektorY.Y, nearPlanePoint.Z - ausdehnungX * _TargetKoord.VektorX.Z - ausdehnung * _TargetKoord.VektorY.Z)
        points3D.Add(newPoint3D)
        newPoint3D = New AS_Point3d(nearPlanePoint.X - ausdehnungX * _TargetKoord.VektorX.X + ausdehnung * _TargetKoord.VektorY.X, nearPlanePoint.Y - ausdehnungX * _TargetKoord.VektorX.Y + ausdehnung * _TargetKoord.VektorY.Y, nearPlanePoint.Z - ausdehnungX * _TargetKoord.VektorX.Z + ausdehnung * _TargetKoord.VektorY.Z)
        points3D.Add(newPoint3D)

    End Sub


    ''' <summary>
    ''' Compares two viewing directions by azimuth and elevation. One is the camera's own, read from
    ''' _TargetKoord as Tilt reads it; the other is given by newView_VektorZ and newView_VektorX.
    ''' The differences come back in pDelGrundWinkel and pDelNeigung.
    ''' </summary>
    Sub GetCameraToZeichenkreuzAxis(ByVal newView_VektorZ As AS_Vector3d, ByVal newView_VektorX As AS_Vector3d, ByRef pDelGrundWinkel As Double, ByRef pDelNeigung As Double, ByVal pIsOrtho As Boolean)
        'diese Routine sagt aus, wie das eigentlich abwichende Modell gedreht werden muss
        'damit es in der Zeichenkreusansicht die gleiche Lage aufweist, wie in der Kameraansicht
        Dim pXY As Double

        Dim winkelGrundKer As Double = 0
        Dim winkelNeigungKer As Double
        Dim winkelGrundBes As Double = 0
        Dim winkelNeigungBes As Double


        pXY = Mathe.Distance(0, 0, _TargetKoord.VektorZ.X, _TargetKoord.VektorZ.Y)

        If pXY < AS_Static.IdentischToleranz Then   'Eye liegt senkrecht Unten oder oben
            If _TargetKoord.VektorZ.Z < 0.0 Then
                winkelNeigungKer = 90.0
            Else
                winkelNeigungKer = -90.0
            End If
            ' For a vertical camera, the azimuth comes from VektorY without the sign reversal that
            ' Tilt applies when looking up.
            winkelGrundKer = Mathe.GetAngle(0, 0, _TargetKoord.VektorY.X, _TargetKoord.VektorY.Y)
        Else
            winkelNeigungKer = Mathe.GetAngle(0, 0, pXY, -_TargetKoord.VektorZ.Z)
            winkelGrundKer = Mathe.GetAngle(0, 0, -_TargetKoord.VektorZ.X, -_TargetKoord.VektorZ.Y)
        End If

        winkelGrundBes = 0
        winkelNeigungBes = 0

        pXY = Mathe.Distance(0, 0, newView_VektorZ.X, newView_VektorZ.Y)

        ' For a vertical given direction, the azimuth is read from newView_VektorX, reversed when
        ' looking up.
        If pXY < AS_Static.IdentischToleranz Then   'Eye liegt senkrecht Unten oder oben
            If newView_VektorZ.Z < 0.0 Then
                winkelNeigungBes = 90.0
                winkelGrundBes = Mathe.GetAngle(0, 0, -newView_VektorX.X, -newView_VektorX.Y)
            Else
                winkelNeigungBes = -90.0
                winkelGrundBes = Mathe.GetAngle(0, 0, newView_VektorX.X, newView_VektorX.Y)
            End If
        Else
            Dim pXYnegativ As Integer = 0
            winkelNeigungBes = Mathe.GetAngle(0, 0, pXY, -newView_VektorZ.Z)
            winkelGrundBes = Mathe.GetAngle(0, 0, -newView_VektorZ.X, -newView_VektorZ.Y)
        End If


        ' In perspective, the given direction is offset by fixed angles before the comparison:
        ' azimuth +15 in both cases, and elevation +29 below -61 or -29 otherwise.
        If Not pIsOrtho Then
            Dim winkel As Double = winkelNeigungBes

            If winkel < -61 Then
                winkelNeigungBes = winkelNeigungBes + 29
                winkelGrundBes = winkelGrundBes + 15
            Else
                winkelNeigungBes = winkelNeigungBes - 29
                winkelGrundBes = winkelGrundBes + 15
            End If
        End If

        ' The azimuth difference is folded into -180..180, so 170 - (-175) = 345 becomes -15. The
        ' elevation difference is not folded.
        pDelGrundWinkel = winkelGrundKer - winkelGrundBes
        If pDelGrundWinkel < -180 Then
            pDelGrundWinkel = pDelGrundWinkel + 360
        ElseIf pDelGrundWinkel > 180 Then
            pDelGrundWinkel = pDelGrundWinkel - 360
        End If
        pDelNeigung = winkelNeigungKer - winkelNeigungBes



    End Sub

    ''' <summary>
    ''' Builds the same mouse ray as GetKoordFromMousePoint and relates it to the stored line
    ''' AS_DrawEngine.glDrawLines(pLineIndex) through Mathe.KreuzungsPunkt3d instead of a plane.
    ''' Returns False when VektorLaengs3d gives the line no direction or when the helper reports no
    ''' result.
    ''' </summary>
    Public Function GetKoordFromMousePointLinienLot(ByVal pMouseLotX As Double, _
                                    ByVal pMouseLotY As Double, _
                                    ByVal pLineIndex As Integer, _
                                    ByVal pFieldOfView As Double, _
                                    ByVal pAspectRatio As Double, _
                                    ByVal pNearPlane As Double, _
                                    ByVal pScreenHeight As Integer, _
                                    ByRef pResPoint As AS_Point3d, _
                                    ByVal pIsOrtho As Boolean) As Boolean

        pResPoint = New AS_Point3d(0, 0, 0)

        Dim laengeLine As Double
        Dim uLine As Double
        Dim vLine As Double
        Dim wLine As Double
        Dim ausdehnungLine As Double
        Dim dx As Double = 0
        Dim dy As Double = 0

        ' Same pixel-to-offset mapping as GetKoordFromMousePoint, in world units for ortho and on
        ' the near plane for perspective.
        If pIsOrtho Then
            dy = (pMouseLotY - pScreenHeight / 2) / (pScreenHeight / 2) * OrtoHeight
            dx = (pMouseLotX - pScreenHeight * pAspectRatio / 2) / (pScreenHeight / 2) * OrtoHeight
        Else
            ausdehnungLine = pNearPlane * Mathe.Tan(pFieldOfView / 2)
            dy = (pMouseLotY - pScreenHeight / 2) / (pScreenHeight / 2) * ausdehnungLine
            dx = (pMouseLotX - pScreenHeight * pAspectRatio / 2) / (pScreenHeight / 2) * ausdehnungLine
        End If

        'Die Screenpos. entsprechend zuweisen
        Dim nearPlanePoint As New AS_Point3d(EyePoint.X + pNearPlane * -_TargetKoord.VektorZ.X _
                                             , EyePoint.Y + pNearPlane * -_TargetKoord.VektorZ.Y _
                                             , EyePoint.Z + pNearPlane * -_TargetKoord.VektorZ.Z)

        Dim viewPoint As New AS_Point3d(nearPlanePoint.X + dx * _TargetKoord.VektorX.X + dy * _TargetKoord.VektorY.X _
                                        , nearPlanePoint.Y + dx * _TargetKoord.VektorX.Y + dy * _TargetKoord.VektorY.Y _
                                        , nearPlanePoint.Z + dx * _TargetKoord.VektorX.Z + dy * _TargetKoord.VektorY.Z)



        ' pLineIndex must index glDrawLines. The line's first end is the base point, and its unit
        ' direction and length come from VektorLaengs3d.
        Dim startPointLineLot As New AS_Point3d(AS_DrawEngine.glDrawLines(pLineIndex).p1X _
                                                   , AS_DrawEngine.glDrawLines(pLineIndex).p1Y _
                                                   , AS_DrawEngine.glDrawLines(pLineIndex).p1Z)

        If Mathe.VektorLaengs3d(startPointLineLot _
                            , New AS_Point3d(AS_DrawEngine.glDrawLines(pLineIndex).p2X _
                                             , AS_DrawEngine.glDrawLines(pLineIndex).p2Y _
                                             , AS_DrawEngine.glDrawLines(pLineIndex).p2Z) _
                            , uLine, vLine, wLine, laengeLine, AS_Static.IdentischToleranz) Then

            'jetzt den Kreuzungspunkt mit der übergebenen Ebene ermitteln
            Dim resVektor_X As Double
            Dim resVektor_Y As Double
            Dim resVektor_Z As Double
            Dim resVektor As AS_Vector3d

            If pIsOrtho Then
                ' Ortho: the ray runs from the mouse point along VektorZ.
                If Mathe.KreuzungsPunkt3d(viewPoint, _TargetKoord.VektorZ, 0, startPointLineLot, New AS_Vector3d(uLine, vLine, wLine), laengeLine, pResPoint) Then Return True
            Else
                resVektor_X = 1
                resVektor_Y = 0
                resVektor_Z = 0
                resVektor = New AS_Vector3d(resVektor_X, resVektor_Y, resVektor_Z)
                ' Perspective: the ray runs from the eye through the mouse point, keeping (1,0,0)
                ' only if VektorLaengs3d returns False.
                If Mathe.VektorLaengs3d(EyePoint, viewPoint, resVektor_X, resVektor_Y, resVektor_Z, AS_Static.IdentischToleranz) Then
                    resVektor = New AS_Vector3d(resVektor_X, resVektor_Y, resVektor_Z)
                End If
                If Mathe.KreuzungsPunkt3d(EyePoint, resVektor, 0, startPointLineLot, New AS_Vector3d(uLine, vLine, wLine), laengeLine, pResPoint) Then Return True
            End If


        End If


        Return False

    End Function

    ''' <summary>
    ''' Moves the target along the viewing axis to the depth of pPoint while keeping the eye fixed,
    ''' and makes pPoint the Tilt pivot. Nothing changes when the resulting eye distance would not
    ''' exceed pNearPlane.
    ''' </summary>
    Public Sub SetTargetDepth(ByVal pPoint As AS_Point3d, ByVal pNearPlane As Double)
        ' dz is how far pPoint lies from the target toward the eye, (pPoint - target)·VektorZ; it
        ' is negative when the point lies beyond the target.
        Dim dz As Double = Mathe.TransformBy(_TargetKoord.Origin, _TargetKoord.VektorZ, pPoint)

        ' Example: distance 10 and dz 3 give distance 7, with the target moved 3 toward the eye.
        ' The eye, target + dz*VektorZ + (10 - dz)*VektorZ, stays put. With near 1, dz 9.5 would
        ' leave 0.5, so nothing changes.
        If _EyeDistance - dz > pNearPlane Then
            _EyeDistance -= dz
            _TargetKoord.Origin = New AS_Point3d(_TargetKoord.Origin.X + dz * _TargetKoord.VektorZ.X, _TargetKoord.Origin.Y + dz * _TargetKoord.VektorZ.Y, _TargetKoord.Origin.Z + dz * _TargetKoord.VektorZ.Z)
            _TargetKoord.Origin.X = _TargetKoord.Origin.X
            _TargetKoord.Origin.Y = _TargetKoord.Origin.Y
            _TargetKoord.Origin.Z = _TargetKoord.Origin.Z

            ' The pivot becomes the picked point itself, not the new target on the axis, so Tilt
            ' takes its pivot branch unless pPoint lies on the axis.
            _DrehPoint = New AS_Point3d(pPoint.X, pPoint.Y, pPoint.Z)
        End If
    End Sub

End Class
