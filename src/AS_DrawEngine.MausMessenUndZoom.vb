' Draws measurement markers and results into the preview token stream, builds the crosshair
' coordinate system from picked points and lines, runs zoom and tilt countdowns, and handles mouse
' clicks and hovering on the crosshair. Every drawing path emits LineStart/LineNext/LineEnd tokens
' through glPreviewVertex_Add, and the two marker helpers are shared by the measurement drawing.
' AxisSetPoint2 stores the picked line's end points in _Axis3Punkte_Punkt1/2, and AxisSetPoint3
' later combines them with a third point. ZoomByWheel sets _ZoomIsBusy, and TimerTick or
' SetZoomWait clear it. ZeichenkreutzMouseMove sets _AngleCurr and HighLightedToken, which
' ZeichekreutzMouseDown then consumes.
Imports Tao.OpenGl

Partial Public Class AS_DrawEngine




    ''' <summary>
    ''' Emits the preview for the current measurement from AS_FunktionsManger.MessenProperties.
    ''' Status 1 draws the second pick, then the first pick and, if ResultError is 0, the result
    ''' lines. Status 2 draws only the first pick, in red. Status 0 or below emits nothing.
    ''' </summary>
    Public Sub Mouse_Click_or_Move_DrawMessen()
        ' Marker sizes in model units. A single point gets axis arms of 0.02 and a diamond of
        ' 0.016. Line end points get 0.016 and 0.012. Plane markers get roughly 0.06 (0.02 × 3)
        ' for the axes and 0.04 (0.016 × 2.5) for the square.
        Dim RautenMin As Double = 0.020000000000000004
        Dim RautenAchse As Double = 0.016
        Dim AchseLinieMin_DefaultError As Double = 0.016 + 0
        Dim AchseLinieMin_DefaultOk As Double = 0.012 + 0


        ' The red colour set here also stays in effect for the first pick drawn further down,
        ' because no other colour token is emitted between them.
        If (AS_FunktionsManger.MessenProperties.Status = 1) Then
            glPreviewVertex_Add(AS_glToken.SetColorTempMarker, 208, 80, 80)

            Select Case AS_FunktionsManger.MessenProperties.MessPunkt2_Type
                Case AS_FunktionsManger.AS_MessP_Type.Punkt
                    Mouse_Click_or_Move_Draw_PointMarker(AS_FunktionsManger.MessenProperties.MessPunkt2_LineP1, RautenMin, RautenAchse)

                Case AS_FunktionsManger.AS_MessP_Type.Linie
                    ' The segment is drawn at width 2, then the width is set back to 1 so the
                    ' end-point markers that follow are thin.
                    glPreviewVertex_Add(AS_glToken.SetLineWidth, 2, 0, 0)
                    glPreviewVertex_Add(AS_glToken.LineStart, AS_FunktionsManger.MessenProperties.MessPunkt2_LineP1.X, AS_FunktionsManger.MessenProperties.MessPunkt2_LineP1.Y, AS_FunktionsManger.MessenProperties.MessPunkt2_LineP1.Z)
                    glPreviewVertex_Add(AS_glToken.LineEnd, AS_FunktionsManger.MessenProperties.MessPunkt2_LineP2.X, AS_FunktionsManger.MessenProperties.MessPunkt2_LineP2.Y, AS_FunktionsManger.MessenProperties.MessPunkt2_LineP2.Z)
                    glPreviewVertex_Add(AS_glToken.SetLineWidth, 1, 0, 0)
                    Mouse_Click_or_Move_Draw_PointMarker(AS_FunktionsManger.MessenProperties.MessPunkt2_LineP1, AchseLinieMin_DefaultError, AchseLinieMin_DefaultOk)
                    Mouse_Click_or_Move_Draw_PointMarker(AS_FunktionsManger.MessenProperties.MessPunkt2_LineP2, AchseLinieMin_DefaultError, AchseLinieMin_DefaultOk)

                Case AS_FunktionsManger.AS_MessP_Type.Ebene
                    ' For a plane, LineP2 is passed as a direction vector that is added to LineP1,
                    ' not as a second point.
                    Mouse_Click_or_Move_Draw_EbeneMarker(AS_FunktionsManger.MessenProperties.MessPunkt2_LineP1, AS_FunktionsManger.MessenProperties.MessPunkt2_LineP2, RautenMin * 3, RautenAchse * 2.5)

            End Select
        End If

        If (AS_FunktionsManger.MessenProperties.Status > 0) Then
            ' With Status 1 the red colour is already active from the block above, so it only
            ' needs to be set here for Status 2.
            If (AS_FunktionsManger.MessenProperties.Status = 2) Then
                glPreviewVertex_Add(AS_glToken.SetColorTempMarker, 208, 80, 80)
            End If

            Select Case AS_FunktionsManger.MessenProperties.MessPunkt1_Type
                Case AS_FunktionsManger.AS_MessP_Type.Punkt
                    Mouse_Click_or_Move_Draw_PointMarker(AS_FunktionsManger.MessenProperties.MessPunkt1_LineP1, RautenMin, RautenAchse)

                Case AS_FunktionsManger.AS_MessP_Type.Linie
                    glPreviewVertex_Add(AS_glToken.SetLineWidth, 2, 0, 0)
                    glPreviewVertex_Add(AS_glToken.LineStart, AS_FunktionsManger.MessenProperties.MessPunkt1_LineP1.X, AS_FunktionsManger.MessenProperties.MessPunkt1_LineP1.Y, AS_FunktionsManger.MessenProperties.MessPunkt1_LineP1.Z)
                    glPreviewVertex_Add(AS_glToken.LineEnd, AS_FunktionsManger.MessenProperties.MessPunkt1_LineP2.X, AS_FunktionsManger.MessenProperties.MessPunkt1_LineP2.Y, AS_FunktionsManger.MessenProperties.MessPunkt1_LineP2.Z)
                    glPreviewVertex_Add(AS_glToken.SetLineWidth, 1, 0, 0)
                    Mouse_Click_or_Move_Draw_PointMarker(AS_FunktionsManger.MessenProperties.MessPunkt1_LineP1, AchseLinieMin_DefaultError, AchseLinieMin_DefaultOk)
                    Mouse_Click_or_Move_Draw_PointMarker(AS_FunktionsManger.MessenProperties.MessPunkt1_LineP2, AchseLinieMin_DefaultError, AchseLinieMin_DefaultOk)
                Case AS_FunktionsManger.AS_MessP_Type.Ebene
                    Mouse_Click_or_Move_Draw_EbeneMarker(AS_FunktionsManger.MessenProperties.MessPunkt1_LineP1, AS_FunktionsManger.MessenProperties.MessPunkt1_LineP2, RautenMin * 3, RautenAchse * 2.5)

            End Select

            ' The helper lines and the result line are only drawn while the second pick is active
            ' and the calculation reported no error. The optional Quer lines use the current red
            ' colour and width 1.
            If (AS_FunktionsManger.MessenProperties.Status = 1 AndAlso AS_FunktionsManger.MessenProperties.ResultError = 0) Then
                If (AS_FunktionsManger.MessenProperties.HasResultQuer_0 = True) Then
                    glPreviewVertex_Add(AS_glToken.LineStart, AS_FunktionsManger.MessenProperties.ResultQuer_0P1.X, AS_FunktionsManger.MessenProperties.ResultQuer_0P1.Y, AS_FunktionsManger.MessenProperties.ResultQuer_0P1.Z)
                    glPreviewVertex_Add(AS_glToken.LineEnd, AS_FunktionsManger.MessenProperties.ResultQuer_0P2.X, AS_FunktionsManger.MessenProperties.ResultQuer_0P2.Y, AS_FunktionsManger.MessenProperties.ResultQuer_0P2.Z)
                End If
                If (AS_FunktionsManger.MessenProperties.HasResultQuer_1 = True) Then
                    glPreviewVertex_Add(AS_glToken.LineStart, AS_FunktionsManger.MessenProperties.ResultQuer_1P1.X, AS_FunktionsManger.MessenProperties.ResultQuer_1P1.Y, AS_FunktionsManger.MessenProperties.ResultQuer_1P1.Z)
                    glPreviewVertex_Add(AS_glToken.LineEnd, AS_FunktionsManger.MessenProperties.ResultQuer_1P2.X, AS_FunktionsManger.MessenProperties.ResultQuer_1P2.Y, AS_FunktionsManger.MessenProperties.ResultQuer_1P2.Z)
                End If
                ' The main result segment is emitted last, in blue and at width 2, so it is drawn
                ' after the helper lines.
                glPreviewVertex_Add(AS_glToken.SetColorTempMarker, 0, 0, 255)
                glPreviewVertex_Add(AS_glToken.SetLineWidth, 2, 0, 0)
                glPreviewVertex_Add(AS_glToken.LineStart, AS_FunktionsManger.MessenProperties.ResultP1.X, AS_FunktionsManger.MessenProperties.ResultP1.Y, AS_FunktionsManger.MessenProperties.ResultP1.Z)
                glPreviewVertex_Add(AS_glToken.LineEnd, AS_FunktionsManger.MessenProperties.ResultP2.X, AS_FunktionsManger.MessenProperties.ResultP2.Y, AS_FunktionsManger.MessenProperties.ResultP2.Z)
            End If
        End If

    End Sub


    '-------------------------------------------------------------------------------------------
    ' Achsmarker: Vector nach ausen
    '-------------------------------------------------------------------------------------------
    Public Sub Mouse_Click_or_Move_Draw_PointMarker(ByVal pPoint As AS_Point3d, pLengthAchse As Double, pLengthRaute As Double)

        ' Closed diamond in the XY plane through the four points at ±pLengthRaute on X and Y,
        ' repeating the first corner to close it. For point (0,0,0) and 0.016 the corners are
        ' (0.016,0,0), (0,0.016,0), (-0.016,0,0) and (0,-0.016,0).
        glPreviewVertex_Add(AS_glToken.LineStart, pPoint.X + pLengthRaute, pPoint.Y, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineNext, pPoint.X, pPoint.Y + pLengthRaute, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineNext, pPoint.X - pLengthRaute, pPoint.Y, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineNext, pPoint.X, pPoint.Y - pLengthRaute, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineEnd, pPoint.X + pLengthRaute, pPoint.Y, pPoint.Z)

        ' Second closed diamond, in the YZ plane, sharing the Y corners with the first one.
        glPreviewVertex_Add(AS_glToken.LineStart, pPoint.X, pPoint.Y, pPoint.Z + pLengthRaute)
        glPreviewVertex_Add(AS_glToken.LineNext, pPoint.X, pPoint.Y + pLengthRaute, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineNext, pPoint.X, pPoint.Y, pPoint.Z - pLengthRaute)
        glPreviewVertex_Add(AS_glToken.LineNext, pPoint.X, pPoint.Y - pLengthRaute, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineEnd, pPoint.X, pPoint.Y, pPoint.Z + pLengthRaute)

        ' Third closed diamond, in the XZ plane. Together the three outline an octahedron around
        ' the point.
        glPreviewVertex_Add(AS_glToken.LineStart, pPoint.X, pPoint.Y, pPoint.Z + pLengthRaute)
        glPreviewVertex_Add(AS_glToken.LineNext, pPoint.X + pLengthRaute, pPoint.Y, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineNext, pPoint.X, pPoint.Y, pPoint.Z - pLengthRaute)
        glPreviewVertex_Add(AS_glToken.LineNext, pPoint.X - pLengthRaute, pPoint.Y, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineEnd, pPoint.X, pPoint.Y, pPoint.Z + pLengthRaute)


        ' Three separate segments of length 2 × pLengthAchse through the point, one along each
        ' world axis. Each is a LineStart/LineEnd pair, so none joins the diamond polylines.
        glPreviewVertex_Add(AS_glToken.LineStart, pPoint.X + pLengthAchse, pPoint.Y, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineEnd, pPoint.X - pLengthAchse, pPoint.Y, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineStart, pPoint.X, pPoint.Y + pLengthAchse, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineEnd, pPoint.X, pPoint.Y - pLengthAchse, pPoint.Z)
        glPreviewVertex_Add(AS_glToken.LineStart, pPoint.X, pPoint.Y, pPoint.Z + pLengthAchse)
        glPreviewVertex_Add(AS_glToken.LineEnd, pPoint.X, pPoint.Y, pPoint.Z - pLengthAchse)

    End Sub

    '-------------------------------------------------------------------------------------------
    ' Achsmarker: Vector nach ausen
    '-------------------------------------------------------------------------------------------
    Public Sub Mouse_Click_or_Move_Draw_EbeneMarker(ByVal pPoint As AS_Point3d, ByVal pVektor As AS_Point3d, pLengthAchse As Double, pLengthRaute As Double)
        ' A local system is built from the point offset by pVektor and from the point itself. The
        ' marker is described in local X/Y coordinates with Z = 0, and TransformTo converts each
        ' corner to world coordinates.
        Dim mKrggCoord As New AS_CoordinatenSystem(New AS_Point3d(pPoint.X + pVektor.X, pPoint.Y + pVektor.Y, pPoint.Z + pVektor.Z), pPoint, AS_Static.IdentischToleranz)
        Dim X, Y, Z As Double

        ' Two crossing segments of length 2 × pLengthAchse along the local X and Y directions.
        mKrggCoord.TransformTo(+pLengthAchse, 0, 0, X, Y, Z)
        glPreviewVertex_Add(AS_glToken.LineStart, X, Y, Z)
        mKrggCoord.TransformTo(-pLengthAchse, 0, 0, X, Y, Z)
        glPreviewVertex_Add(AS_glToken.LineEnd, X, Y, Z)

        mKrggCoord.TransformTo(0, +pLengthAchse, 0, X, Y, Z)
        glPreviewVertex_Add(AS_glToken.LineStart, X, Y, Z)
        mKrggCoord.TransformTo(0, -pLengthAchse, 0, X, Y, Z)
        glPreviewVertex_Add(AS_glToken.LineEnd, X, Y, Z)

        ' Closed square with corners at ±pLengthRaute in the local plane. It starts and ends at
        ' (-r,-r) so the polyline closes.
        mKrggCoord.TransformTo(-pLengthRaute, -pLengthRaute, 0, X, Y, Z)
        glPreviewVertex_Add(AS_glToken.LineStart, X, Y, Z)
        mKrggCoord.TransformTo(+pLengthRaute, -pLengthRaute, 0, X, Y, Z)
        glPreviewVertex_Add(AS_glToken.LineNext, X, Y, Z)
        mKrggCoord.TransformTo(+pLengthRaute, +pLengthRaute, 0, X, Y, Z)
        glPreviewVertex_Add(AS_glToken.LineNext, X, Y, Z)
        mKrggCoord.TransformTo(-pLengthRaute, +pLengthRaute, 0, X, Y, Z)
        glPreviewVertex_Add(AS_glToken.LineNext, X, Y, Z)
        mKrggCoord.TransformTo(-pLengthRaute, -pLengthRaute, 0, X, Y, Z)
        glPreviewVertex_Add(AS_glToken.LineEnd, X, Y, Z)


    End Sub


    '-------------------------------------------------------------------------------------------
    ' ScaleFaktor-Differenz pixelSpace nachführen. Wenn Ohne History aktualisieren.
    '-------------------------------------------------------------------------------------------
    Public Sub UpdateScreenScale()

        ' Refreshes the scaled preview first. The previous mouse-move selection is then replayed
        ' with its stored values, but only when the stored selection type is 0.
        _ModelView.UpdatePreviewScaled()

        If (_MouseSelectPrevType = 0) Then
            _ModelView.SelectMouseMove(_MouseSelectPrevType, _MouseSelectPrevP1, _MouseSelectPrevP1_Ebene, _MouseSelectPrevP2, _MouseSelectPrevP2, _MouseSelectPrevIsWithKreuzebene, -1)
        End If

    End Sub


    ''' <summary>
    ''' Takes a third picked point and, together with the two line points stored by AxisSetPoint2,
    ''' asks GetNormalVektor for a normal. Only a return value of 0 is treated as success. Otherwise
    ''' nothing changes, and the ByRef flags keep whatever values the caller passed in.
    ''' </summary>
    Public Sub AxisSetPoint3(ByVal pPoint As AS_Point3d, ByRef pUpdateControls As Boolean, ByRef pUpdateDisplay As Boolean, ByRef pSetPosition As Boolean, ByRef pResumeFunction As Boolean)
        Dim mVektorX As Double = 0
        Dim mVektorY As Double = 0
        Dim mVektorZ As Double = 0

        If (Mathe.GetNormalVektor(_Axis3Punkte_Punkt1.X, _Axis3Punkte_Punkt1.Y, _Axis3Punkte_Punkt1.Z, _Axis3Punkte_Punkt2.X, _Axis3Punkte_Punkt2.Y, _Axis3Punkte_Punkt2.Z, pPoint.X, pPoint.Y, pPoint.Z, mVektorX, mVektorY, mVektorZ, AS_Static.IdentischToleranz) = 0) Then

            ' The normal is flipped when its Z is below minus the tolerance, so the resulting axis
            ' never points noticeably downward. For example, (0,0,-1) becomes (0,0,1).
            If (mVektorZ < -AS_Static.IdentischToleranz) Then
                mVektorX = -mVektorX
                mVektorY = -mVektorY
                mVektorZ = -mVektorZ
            End If

            ' The crosshair keeps its current origin and is rebuilt around the point origin +
            ' normal. Then the plan is refreshed, the function leaves graphic mode, and the caller
            ' is told to resume and update.
            _CurrKreuzCoord = New AS_CoordinatenSystem(New AS_Point3d(_CurrKreuzCoord.Origin.X + mVektorX, _CurrKreuzCoord.Origin.Y + mVektorY, _CurrKreuzCoord.Origin.Z + mVektorZ), _CurrKreuzCoord.Origin, AS_Static.IdentischToleranz)
            SetCurrPlan(False)
            AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.NonGraphic
            pResumeFunction = True
            pUpdateControls = True
            pUpdateDisplay = True
            pSetPosition = True
        End If

    End Sub


    ''' <summary>
    ''' Re-centres the crosshair on pLotPoint using a picked line. Lines no longer than 3 ×
    ''' IdentischToleranz are ignored entirely, leaving all state and ByRef flags untouched.
    ''' </summary>
    Public Sub AxisSetPoint2(ByVal pLinieP1 As AS_Point3d, ByVal pLinieP2 As AS_Point3d, ByVal pLotPoint As AS_Point3d, ByRef pUpdateControls As Boolean, ByRef pUpdateDisplay As Boolean, ByRef pSetPosition As Boolean, ByRef pResumeFunction As Boolean)

        If (Mathe.Distance3d(pLinieP1.X, pLinieP1.Y, pLinieP1.Z, pLinieP2.X, pLinieP2.Y, pLinieP2.Z) > AS_Static.IdentischToleranz * 3) Then

            ' The default axis direction is world Z. It is replaced only when the inclined-line
            ' branch below completes all three geometry calls successfully.
            Dim mVektor_Start As New AS_Vector3d(0, 0, 1)
            ' For a line with no height difference, only its plan angle is kept in _Angle and
            ' _AngleCurr. The angle is wrapped into the range (-180, 180], and both ±180 are
            ' stored as 180. For example, a result of 270 becomes -90.
            If (System.Math.Abs(pLinieP1.Z - pLinieP2.Z) < AS_Static.IdentischToleranz) Then
                Dim mAngle As Double = Mathe.GetAngle(pLinieP1.X, pLinieP1.Y, pLinieP2.X, pLinieP2.Y)
                If (Mathe.EqualsValue(mAngle, 180, AS_Static.MatheToleranz) OrElse Mathe.EqualsValue(mAngle, -180, AS_Static.MatheToleranz)) Then
                    mAngle = 180
                ElseIf (mAngle > +180) Then
                    mAngle -= 360
                ElseIf (mAngle < -180) Then
                    mAngle += 360
                End If
                _Angle = mAngle
                _AngleCurr = mAngle
            Else
                ' For an inclined line, _AngleCurr is set to 90. The line direction and world Z
                ' are passed to GetNormalVektor as points around the origin. The negated first
                ' result is then combined with the direction again, and that second result becomes
                ' the axis direction. If any call fails, the axis stays at world Z.
                _Angle = 0
                _AngleCurr = 90

                Dim mLaengsX As Double
                Dim mLaengsY As Double
                Dim mLaengsZ As Double
                Dim mQuer As Double

                Dim mNormX As Double
                Dim mNormY As Double
                Dim mNormZ As Double


                If (Mathe.VektorLaengs3d(pLinieP1, pLinieP2, mLaengsX, mLaengsY, mLaengsZ, mQuer, AS_Static.IdentischToleranz) = True) Then
                    If (Mathe.GetNormalVektor(0, 0, 1, 0, 0, 0, _
                                      mLaengsX, mLaengsY, mLaengsZ, _
                                      mNormX, mNormY, mNormZ, AS_Static.IdentischToleranz) = 0) Then
                        Dim mNormQuadX As Double
                        Dim mNormQuadY As Double
                        Dim mNormQuadZ As Double
                        If (Mathe.GetNormalVektor(-mNormX, -mNormY, -mNormZ, 0, 0, 0, _
                                      mLaengsX, mLaengsY, mLaengsZ, _
                                      mNormQuadX, mNormQuadY, mNormQuadZ, AS_Static.IdentischToleranz) = 0) Then

                            mVektor_Start = New AS_Vector3d(mNormQuadX, mNormQuadY, mNormQuadZ)
                        End If

                    End If
                End If
            End If

            ' The origin must be set before the rebuild, because the constructor reads
            ' _CurrKreuzCoord.Origin. Without this step the new system would stay at the old
            ' origin.
            _CurrKreuzCoord.Origin = pLotPoint
            _CurrKreuzCoord = New AS_CoordinatenSystem(New AS_Point3d(_CurrKreuzCoord.Origin.X + mVektor_Start.X, _CurrKreuzCoord.Origin.Y + mVektor_Start.Y, _CurrKreuzCoord.Origin.Z + mVektor_Start.Z), _CurrKreuzCoord.Origin, AS_Static.IdentischToleranz)
            SetCurrPlan(False)

            ' Copies of the line end points are kept for a following AxisSetPoint3 call.
            _Axis3Punkte_Punkt1 = New AS_Point3d(pLinieP1.X, pLinieP1.Y, pLinieP1.Z)
            _Axis3Punkte_Punkt2 = New AS_Point3d(pLinieP2.X, pLinieP2.Y, pLinieP2.Z)

            If (AS_FunktionsManger.Draw_IsStatusFrei = True) Then
                AS_FunktionsManger.Draw_IsStatusFrei = False
            End If

            If (AS_FunktionsManger.Draw_IsStatusMove = True) Then
                AS_FunktionsManger.Draw_IsStatusMove = False
            End If


            ' Three-point axis sequence. Being in Point2 advances the state to Point3. Being in
            ' Point3 leaves graphic mode and asks the caller to resume. Any other state is left
            ' unchanged.
            If (_Axis3PunkteStatus = AS_Axis3Punkte.Point2) Then
                _Axis3PunkteStatus = AS_Axis3Punkte.Point3
            ElseIf (_Axis3PunkteStatus = AS_Axis3Punkte.Point3) Then
                AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.NonGraphic
                pResumeFunction = True
            End If


            pUpdateControls = True
            pUpdateDisplay = True
            pSetPosition = True
        End If


    End Sub

    '-------------------------------------------------------------------------------------------
    ' Zoom  State-Machine
    '-------------------------------------------------------------------------------------------
    Public Function ZoomByWheel(ByVal pDelta As Integer)
        _ZoomIsBusy = True
        _ZoomX = CInt(MouseWheelX())
        _ZoomY = CInt(MouseWheelY())

        If (_ModelView.ZoomByWheel(pDelta, MouseWheelX(), MouseWheelY())) Then

            RefreshRubberLine()
            UpdateScreenScale()
            If (pDelta > 0) Then
                _ModelView.ModelSpaceFeedbackRotationDepth()
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Advances two countdowns, one per timer tick. The zoom countdown returns True only on the
    ''' tick that reaches 0, which also clears the busy flag and skips tilting for that tick. For
    ''' example, with _ZoomWait = 3 the third tick returns True. Each pending tilt tick applies one
    ''' angle/inclination step and returns True, and the last step clears the busy flag.
    ''' </summary>
    Public Function TimerTick() As Boolean

        If (_ZoomWait > 0) Then
            _ZoomWait = _ZoomWait - 1
            If (_ZoomWait = 0) Then
                _ZoomIsBusy = False
                Return True
            End If
        End If

        If (_TiltAxisWait > 0) Then
            _TiltAxisWait = _TiltAxisWait - 1
            _ModelView.CameraAchseTilt(_TiltAxisDelWinkel, _TiltAxisDelNeigung, True)

            If (_TiltAxisWait = 0) Then
                _ZoomIsBusy = False
            End If
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' A positive time arms the zoom countdown that TimerTick counts down. Zero or a negative value
    ''' ends it immediately and clears the busy flag.
    ''' </summary>
    Public Sub SetZoomWait(ByVal pTime As Integer)

        If (pTime > 0) Then
            _ZoomWait = pTime
        Else
            _ZoomWait = 0
            _ZoomIsBusy = False
        End If
    End Sub


    Public Sub ZoomToFit(ByVal pResetCamera As Boolean)
        ' When resetting, the camera looks at the bounding-box middle from an offset of (1, 2,
        ' -1.7) times the XY diagonal, with diagonals under 0.5 replaced by 1. For a box spanning
        ' 0..3 by 0..4 the diagonal is 5, so the eye sits at middle + (5, 10, -8.5).
        If (pResetCamera) Then
            Dim lVektorHorizontal As Double = Mathe.Distance(ModelSpace.BoundingBox.MinX, ModelSpace.BoundingBox.MinY, ModelSpace.BoundingBox.MaxX, ModelSpace.BoundingBox.MaxY)
            If (lVektorHorizontal < 0.5) Then
                lVektorHorizontal = 1
            End If

            _ModelView.SetCameraViewDirection(ModelSpace.BoundingBox.MiddleX + 1.0 * lVektorHorizontal, ModelSpace.BoundingBox.MiddleY + 2.0 * lVektorHorizontal, ModelSpace.BoundingBox.MiddleZ - 1.7 * lVektorHorizontal, ModelSpace.BoundingBox.MiddleX, ModelSpace.BoundingBox.MiddleY, ModelSpace.BoundingBox.MiddleZ)
        End If
        ' The view then fits the model using a 0.9 factor and the static 3D and ortho margins,
        ' whether or not the camera was reset.
        _ModelView.ZoomToFit(0.9, AS_Static.ScreenMargin3D, AS_Static.ScreenMarginOrtho, 0, Nothing)
        RefreshRubberLine()
    End Sub

    ''' <summary>
    ''' Handles a click on a crosshair element and returns True, boxed as Object, when a redraw is
    ''' needed. pSetAxisMode is 0 unless an axis-related branch sets it to 1 or 2. FunctionDraw runs
    ''' here only when a redraw is needed and the mode is still 0.
    ''' </summary>
    Public Function ZeichekreutzMouseDown(ByVal pToken As AS_glToken, ByRef pSetAxisMode As Byte)

        pSetAxisMode = 0
        ' The draw status is remembered before the click so that any change to it, for example
        ' through the angle toggle, forces a redraw at the end.
        Dim mDrawStatus As AS_FunktionsManger.AS_DrawStatus = AS_FunktionsManger.DrawStatus
        Dim mRedraw As Boolean
        Select Case pToken
            Case AS_glToken.CreukreisMiddle
                ' Outside axis mode the point-connecting flag is toggled, which always differs
                ' from its old value and so always triggers a redraw. In axis mode the Z-move flag
                ' is toggled instead.
                If (AS_FunktionsManger.FunktionType <> AS_FunktionsManger.AS_FunktionType.Axis) Then
                    Dim mOrgStatus As Boolean = AS_FunktionsManger.Draw_IsStatusPunkteVerbinden
                    AS_FunktionsManger.Draw_IsStatusPunkteVerbinden = Not AS_FunktionsManger.Draw_IsStatusPunkteVerbinden
                    If (AS_FunktionsManger.Draw_IsStatusPunkteVerbinden <> mOrgStatus) Then
                        mRedraw = True
                    End If
                Else
                    _AxisIsMoveZ = Not _AxisIsMoveZ
                    mRedraw = True
                End If

            Case AS_glToken.CreukreisWinkel
                If (AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle) Then
                    AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Draw
                Else
                    AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle
                End If


            Case AS_glToken.CreukreisZ_Achse
                If (AS_FunktionsManger.FunktionType <> AS_FunktionsManger.AS_FunktionType.Axis) Then
                    pSetAxisMode = 1
                    _AxisIsMoveZ = False
                    mRedraw = True
                Else
                    mRedraw = True
                    pSetAxisMode = 2
                End If
            ' Toggles between axis mode and draw mode and reports 2 when leaving axis mode and 1
            ' when entering it.
            Case AS_glToken.Achse
                If (AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis) Then
                    AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Draw
                    mRedraw = True
                    pSetAxisMode = 2
                Else
                    AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis
                    mRedraw = True
                    pSetAxisMode = 1
                End If

            Case AS_glToken.Null

            Case AS_glToken.Zeichenkreis0, _
                  AS_glToken.Zeichenkreis0_R, _
                  AS_glToken.Zeichenkreis1, _
                  AS_glToken.Zeichenkreis1_R, _
                  AS_glToken.Zeichenkreis2, _
                  AS_glToken.Zeichenkreis2_R, _
                  AS_glToken.Zeichenkreis3, _
                  AS_glToken.Zeichenkreis3_R

                ' In axis mode the crosshair is turned to the sector chosen by the last mouse
                ' move. The new reference point is origin + s·(cos(_AngleCurr)·X +
                ' sin(_AngleCurr)·Y) + c·Z, with s = Mathe.Sin(90) and c = Mathe.Cos(90). Both
                ' angles are then reset to 0, and the camera is tilted if auto-tilt is on.
                If (AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis) Then
                    Dim mAngleSin As Double = Mathe.Sin(90)
                    Dim mAngleCos As Double = Mathe.Cos(90)
                    Dim mLeftRightSin As Double = Mathe.Cos(_AngleCurr)
                    Dim mLeftRightCos As Double = Mathe.Sin(_AngleCurr)

                    Dim mPoint As New AS_Point3d(_CurrKreuzCoord.Origin.X + mAngleSin * (mLeftRightSin) * _CurrKreuzCoord.VektorX.X + mAngleSin * (mLeftRightCos) * _CurrKreuzCoord.VektorY.X + mAngleCos * _CurrKreuzCoord.VektorZ.X, _
                                                 _CurrKreuzCoord.Origin.Y + mAngleSin * (mLeftRightSin) * _CurrKreuzCoord.VektorX.Y + mAngleSin * (mLeftRightCos) * _CurrKreuzCoord.VektorY.Y + mAngleCos * _CurrKreuzCoord.VektorZ.Y, _
                                                 _CurrKreuzCoord.Origin.Z + mAngleSin * (mLeftRightSin) * _CurrKreuzCoord.VektorX.Z + mAngleSin * (mLeftRightCos) * _CurrKreuzCoord.VektorY.Z + mAngleCos * _CurrKreuzCoord.VektorZ.Z)

                    _CurrKreuzCoord = New AS_CoordinatenSystem(mPoint, _CurrKreuzCoord.Origin, AS_Static.MatheToleranz)
                    Me.SetCurrPlan(False)

                    _Angle = 0
                    _AngleCurr = 0

                    pSetAxisMode = 2
                    mRedraw = True
                    If (_AxisIsAutoTilt) Then
                        TiltCamera()
                    End If
                Else
                    ' Outside axis mode a sector click only toggles the move status.
                    AS_FunktionsManger.Draw_IsStatusMove = Not AS_FunktionsManger.Draw_IsStatusMove
                    mRedraw = True
                End If
        End Select
        If (mDrawStatus <> AS_FunktionsManger.DrawStatus) Then
            mRedraw = True
        End If

        If (mRedraw = True) Then
            If (pSetAxisMode = 0) Then
                FunctionDraw(True)
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Records the press position and clears the minimum click distance. SetMouseClickedMinDistance
    ''' sets it later, and MouseDragedDistance measures against this stored point.
    ''' </summary>
    Public Sub SetMouseDownPosition(ByVal pX As Double, ByVal pY As Double)
        _MouseDownposition = New AS_Point2d(pX, pY)
        _MouseClickedMinDistance = 0
    End Sub

    Public Sub SetMouseClickedMinDistance()
        _MouseClickedMinDistance = AS_Static.MouseDragedClickedMinDistance
    End Sub

    Public Function MouseDragedDistance(ByVal pX As Double, ByVal pY As Double) As Double
        Return Mathe.Distance(_MouseDownposition.X, _MouseDownposition.Y, pX, pY)
    End Function

    ''' <summary>
    ''' Maps the hovered crosshair element to a highlight token and returns True, boxed as Object,
    ''' when the highlight changed and a redraw was issued. Each sector case stores the side in
    ''' _LeftRight (+1 for left, -1 for _R) and sets _AngleCurr to _Angle + 90, 180 or 270. Sector 0
    ''' leaves _AngleCurr unchanged.
    ''' </summary>
    Public Function ZeichenkreutzMouseMove(ByVal pToken As AS_glToken, ByRef pAngle As Double, ByRef pX_Next As Double, ByRef pY_Next As Double, ByRef pX_Prev As Double, ByRef pY_Prev As Double)
        Dim mHightlight As Boolean
        Dim mTokem As AS_glToken
        Dim mTokenOrg As AS_glToken = HighLightedToken
        mTokem = pToken

        HighLightedToken = AS_glToken.Null
        mHightlight = False
        ' In move status or while drawing lines, a sector is highlighted as a whole. Otherwise the
        ' side-specific _L/_R token is used.
        If (AS_FunktionsManger.Draw_IsStatusMove = True OrElse AS_FunktionsManger.DrawType = AS_FunktionsManger.AS_DrawType.Linie) Then
            mHightlight = True
        End If

        Select Case pToken
            Case AS_glToken.CreukreisMiddle
                HighLightedToken = AS_glToken.InKreis
            Case AS_glToken.CreukreisWinkel
                HighLightedToken = AS_glToken.Winkel
            Case AS_glToken.CreukreisZ_Achse
                HighLightedToken = AS_glToken.Z_Achse


            Case AS_glToken.Achse
                HighLightedToken = AS_glToken.Achse


            Case AS_glToken.Null


            Case AS_glToken.Zeichenkreis0
                _LeftRight = 1
                If (mHightlight) Then
                    HighLightedToken = AS_glToken.Zeichenkreis0
                    ' mTokem is the token that is stored once a change is detected. For every
                    ' sector it is the matching Zeichenkreis0 variant, not the sector's own token.
                    mTokem = AS_glToken.Zeichenkreis0
                Else
                    HighLightedToken = AS_glToken.Zeichenkreis0_L
                    mTokem = AS_glToken.Zeichenkreis0_L
                End If
            Case AS_glToken.Zeichenkreis0_R
                _LeftRight = -1
                If (mHightlight) Then
                    HighLightedToken = AS_glToken.Zeichenkreis0
                    mTokem = AS_glToken.Zeichenkreis0
                Else
                    HighLightedToken = AS_glToken.Zeichenkreis0_R
                    mTokem = AS_glToken.Zeichenkreis0_R
                End If
            Case AS_glToken.Zeichenkreis1
                _AngleCurr = _Angle + 90
                _LeftRight = 1
                If (mHightlight) Then
                    HighLightedToken = AS_glToken.Zeichenkreis1
                    mTokem = AS_glToken.Zeichenkreis0
                Else
                    HighLightedToken = AS_glToken.Zeichenkreis1_L
                    mTokem = AS_glToken.Zeichenkreis0_L
                End If
            Case AS_glToken.Zeichenkreis1_R
                _AngleCurr = _Angle + 90
                _LeftRight = -1
                If (mHightlight) Then
                    HighLightedToken = AS_glToken.Zeichenkreis1
                    mTokem = AS_glToken.Zeichenkreis0
                Else
                    HighLightedToken = AS_glToken.Zeichenkreis1_R
                    mTokem = AS_glToken.Zeichenkreis0_R
                End If
            Case AS_glToken.Zeichenkreis2
                _AngleCurr = _Angle + 180
                _LeftRight = 1
                If (mHightlight) Then
                    HighLightedToken = AS_glToken.Zeichenkreis2
                    mTokem = AS_glToken.Zeichenkreis0
                Else
                    HighLightedToken = AS_glToken.Zeichenkreis2_L
                    mTokem = AS_glToken.Zeichenkreis0_L
                End If
            Case AS_glToken.Zeichenkreis2_R
                _AngleCurr = _Angle + 180
                _LeftRight = -1
                If (mHightlight) Then
                    HighLightedToken = AS_glToken.Zeichenkreis2
                    mTokem = AS_glToken.Zeichenkreis0
                Else
                    HighLightedToken = AS_glToken.Zeichenkreis2_R
                    mTokem = AS_glToken.Zeichenkreis0_R
                End If

            Case AS_glToken.Zeichenkreis3
                _AngleCurr = _Angle + 270
                _LeftRight = 1
                If (mHightlight) Then
                    HighLightedToken = AS_glToken.Zeichenkreis3
                    mTokem = AS_glToken.Zeichenkreis0
                Else
                    HighLightedToken = AS_glToken.Zeichenkreis3_L
                    mTokem = AS_glToken.Zeichenkreis0_L
                End If
            Case AS_glToken.Zeichenkreis3_R
                _AngleCurr = _Angle + 270
                _LeftRight = -1
                If (mHightlight) Then
                    HighLightedToken = AS_glToken.Zeichenkreis3
                    mTokem = AS_glToken.Zeichenkreis0
                Else
                    HighLightedToken = AS_glToken.Zeichenkreis3_R
                    mTokem = AS_glToken.Zeichenkreis0_R
                End If
        End Select

        ' Only one wrap is applied, and only downward. For example, _Angle 120 plus 180 gives 300,
        ' which becomes -60.
        If (_AngleCurr > 180 + AS_Static.MatheToleranz) Then
            _AngleCurr = _AngleCurr - 360
        End If

        Dim mIsChanged As Boolean
        ' The change test compares the previous stored token with the sector-specific highlight.
        ' If they differ, mTokem replaces it and the preview is redrawn.
        If (mTokenOrg <> HighLightedToken) Then
            HighLightedToken = mTokem
            mIsChanged = True
        End If
        If (mIsChanged = True) Then
            FunctionDraw(True)
            Return True
        End If

        Return False
    End Function

End Class
