' Applies drawing-mode changes coming from the UI to the shared AS_FunktionsManger state and to
' this engine's axis fields, then decides whether a redraw is needed. SetStatus works through a
' fixed sequence of optional settings, each guarded by its pSet flag. Each change that takes
' effect raises local flags, and these end in one FunctionDraw call. FunctionDraw refreshes the
' model view and can replay a mouse event at the last cursor position. SetOrtho and TiltCamera
' switch the projection or prepare a stepped camera tilt, and ZeichenkreuzGetPosition passes a
' position query through to the model view.
Option Strict On
Option Explicit On
Imports Tao.OpenGl
Imports System.Math

Partial Public Class AS_DrawEngine

#Region "FELDER"


#End Region

#Region "STATUS "
    ''' <summary>
    ''' Returns True whenever any applied setting requires a redraw, otherwise False.
    ''' pResumeFunction is only written, to True, when status 6 is requested.
    ''' </summary>
    Public Function SetStatus(ByVal pStatus As Integer, ByVal pSetStatus As Boolean,
                                ByVal pVerschieben As Boolean, ByVal pSetVerschieben As Boolean,
                                ByVal pFrei As Boolean, ByVal pSetFrei As Boolean,
                                ByVal pVerbinden As Boolean, ByVal pSetVerbinden As Boolean,
                                ByVal pArrow As Integer, ByVal pSetArrows As Boolean,
                                ByVal pAchseZ As Integer, ByVal pSetAchseZ As Boolean,
                                ByRef pResumeFunction As Boolean) _
                                As Boolean

        ' xDrawAgain decides the return value; xFunctionDraw and xMouseClickNeed decide whether
        ' FunctionDraw runs and whether it replays a mouse event.
        Dim xDrawAgain As Boolean = False
        Dim xFunctionDraw As Boolean = True
        Dim xMouseClickNeed As Boolean = False


        If pSetStatus Then
            If pStatus = 5 Or pStatus = 6 Then
                If pStatus = 5 Then 'Achse
                    AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis
                    _AxisIsMoveZ = False
                    ' Only Point1 survives a mode switch, so a partly entered three-point axis is
                    ' discarded.
                    If _Axis3PunkteStatus = AS_Axis3Punkte.Point2 OrElse
                        _Axis3PunkteStatus = AS_Axis3Punkte.Point3 Then
                        _Axis3PunkteStatus = AS_Axis3Punkte.Point1
                    End If
                    _AngleCurr = _Angle
                    _LeftRight = 1
                    'Reset Highlight
                    HighLightedToken = AS_glToken.Zeichenkreis0
                    ' Status 5 always redraws with FunctionDraw, while status 6 redraws without it
                    ' unless a later block sets xFunctionDraw back to True.
                    xFunctionDraw = True
                Else
                    AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.NonGraphic
                    pResumeFunction = True
                    xFunctionDraw = False
                End If
                xDrawAgain = True
            Else
                ' The previous draw status is saved so the side effects below run only on a real
                ' change.
                Dim tmpDrawStat As AS_FunktionsManger.AS_DrawStatus
                tmpDrawStat = AS_FunktionsManger.DrawStatus

                Select Case pStatus
                    Case 1
                        AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Draw
                        If AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis Then
                            If _AxisIsMoveZ = True Then
                                _AxisIsMoveZ = False
                                xDrawAgain = True
                            End If
                            ' Switching to Draw while in Axis mode leaves move mode, and that
                            ' alone also forces a redraw.
                            If AS_FunktionsManger.Draw_IsStatusMove Then
                                AS_FunktionsManger.Draw_IsStatusMove = False
                                xDrawAgain = True
                            End If
                        End If
                    Case 2
                        _AxisIsMoveZ = False
                        AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle
                        If _Axis3PunkteStatus = AS_Axis3Punkte.Point2 OrElse
                            _Axis3PunkteStatus = AS_Axis3Punkte.Point3 Then
                            _Axis3PunkteStatus = AS_Axis3Punkte.Point1
                        End If
                    Case 4
                        AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis
                        _AxisIsMoveZ = False
                        If _Axis3PunkteStatus <> AS_Axis3Punkte.Point1 Then _Axis3PunkteStatus = AS_Axis3Punkte.Point1
                End Select

                ' A changed draw status clears point connecting and the free flag unless the same
                ' call sets them. The free flag is kept while the Text function is active.
                If tmpDrawStat <> AS_FunktionsManger.DrawStatus Then
                    If Not pSetVerbinden Then AS_FunktionsManger.Draw_IsStatusPunkteVerbinden = False
                    If Not pSetFrei Then
                        If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Text Then

                        Else
                            AS_FunktionsManger.Draw_IsStatusFrei = False
                        End If
                    End If
                    xDrawAgain = True
                End If
            End If
        End If

        If pSetVerschieben Then
            ' A move request is forced to False while moving is disabled, so the stored flag can
            ' only turn on when enabled.
            If Not AS_FunktionsManger.Draw_IsStatusMoveEnabled Then pVerschieben = False
            Dim tmpStatus As Boolean = AS_FunktionsManger.Draw_IsStatusMove
            AS_FunktionsManger.Draw_IsStatusMove = pVerschieben
            ' A real change in move state resets Z-movement and any partial three-point axis, and
            ' asks for a mouse replay so hover state matches the new mode.
            If tmpStatus <> AS_FunktionsManger.Draw_IsStatusMove Then
                If Not pSetVerbinden Then AS_FunktionsManger.Draw_IsStatusPunkteVerbinden = False
                If AS_FunktionsManger.Draw_IsStatusMove Then _AxisIsMoveZ = False
                If _Axis3PunkteStatus = AS_Axis3Punkte.Point2 OrElse
                    _Axis3PunkteStatus = AS_Axis3Punkte.Point3 Then
                    _Axis3PunkteStatus = AS_Axis3Punkte.Point1
                End If
                xMouseClickNeed = True
                xDrawAgain = True
                xFunctionDraw = True
            End If
        End If

        If pSetFrei Then
            Dim tmpStatus As Boolean = AS_FunktionsManger.Draw_IsStatusFrei
            AS_FunktionsManger.Draw_IsStatusFrei = pFrei
            If tmpStatus <> AS_FunktionsManger.Draw_IsStatusFrei Then
                xFunctionDraw = True
                xMouseClickNeed = True
                xDrawAgain = True
            End If
        End If

        If pSetVerbinden Then
            Dim tmpStatus As Boolean = AS_FunktionsManger.Draw_IsStatusPunkteVerbinden
            AS_FunktionsManger.Draw_IsStatusPunkteVerbinden = pVerbinden
            If tmpStatus <> AS_FunktionsManger.Draw_IsStatusPunkteVerbinden Then
                xMouseClickNeed = True
                xFunctionDraw = True
                xDrawAgain = True
            End If
        End If

        ' Chooses which of the four 90-degree rotations of the cross points most nearly along the
        ' requested direction in the current view plane.
        If pSetArrows Then

            Dim xWinkel As Double = 0
            Dim xLength As Double = 0

            Dim xFirst As Boolean = False
            Dim xLongest As Double
            Dim xLongest_Index As Integer
            For i As Integer = 0 To 3

                xWinkel = _Angle + (i * 90)

                Dim xCos As Double = Mathe.Cos(xWinkel)
                Dim xSin As Double = Mathe.Sin(xWinkel)

                ' Unit direction at angle xWinkel, built from the cross's X and Y vectors.
                Dim tmpAxisX_Start As AS_Point3d = New AS_Point3d(
                    (0) + (1 * xCos * _CurrKreuzCoord.VektorX.X) + (1 * xSin * _CurrKreuzCoord.VektorY.X),
                    (0) + (1 * xCos * _CurrKreuzCoord.VektorX.Y) + (1 * xSin * _CurrKreuzCoord.VektorY.Y),
                    (0) + (1 * xCos * _CurrKreuzCoord.VektorX.Z) + (1 * xSin * _CurrKreuzCoord.VektorY.Z))

                ' tmpX and tmpY are that direction's components along the view plane's X and Y
                ' vectors, as returned by Mathe.TransformBy.
                Dim tmpX As Double = Mathe.TransformBy(New AS_Point3d(0, 0, 0),
                                                     _ModelView.CurrPlaneCoord.VektorX, tmpAxisX_Start)
                Dim tmpY As Double = Mathe.TransformBy(New AS_Point3d(0, 0, 0),
                                                     _ModelView.CurrPlaneCoord.VektorY, tmpAxisX_Start)

                ' Code 37 scores by -tmpX, 38 by tmpY, 39 by tmpX and 40 by -tmpY. For any other
                ' code xLength stays 0, so index 0 wins.
                Select Case pArrow
                    Case 37
                        xLength = -tmpX
                    Case 38
                        xLength = tmpY
                    Case 39
                        xLength = tmpX
                    Case 40
                        xLength = -tmpY
                End Select

                ' Ties keep the earlier index because the comparison is strict. Example: with code
                ' 39 and tmpX values 0.2, 0.9, -0.2, -0.9, index 1 wins.
                If Not xFirst Then
                    xFirst = True
                    xLongest_Index = i
                    xLongest = xLength
                Else
                    If xLongest < xLength Then
                        xLongest_Index = i
                        xLongest = xLength
                    End If
                End If
            Next


            ' Example: _Angle 150 with index 2 gives 330, which the wrap below turns into -30.
            ' Values within tolerance of plus or minus 180 become exactly 180.
            _AngleCurr = _Angle + (xLongest_Index * 90)

            If Abs(_AngleCurr - 180) < MatheToleranz OrElse
                Abs(_AngleCurr - (-180)) < MatheToleranz Then
                _AngleCurr = 180
            Else
                If _AngleCurr > 180 Then
                    _AngleCurr = _AngleCurr - 360
                Else
                    If _AngleCurr < -180 Then
                        _AngleCurr = _AngleCurr + 360
                    End If
                End If
            End If

            xDrawAgain = True
        End If

        ' _CurrDrawLength is reset on every redraw, whatever setting caused it.
        If xDrawAgain Then
            _CurrDrawLength = 0
            If xFunctionDraw Then
                FunctionDraw(xMouseClickNeed)
            End If
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Always returns True. A real change switches the projection and refreshes the rubber line; an
    ''' unchanged mode instead starts a camera tilt.
    ''' </summary>
    Public Function SetOrtho(ByVal pStatus As Boolean) As Boolean
        Dim xChange As Boolean = False

        If _ModelView.IsOrtho = pStatus Then

        Else
            xChange = True
        End If
        _ModelView.IsOrtho = pStatus

        If xChange Then
            _ModelView.ChangeOrtho()
            RefreshRubberLine()
            Return True
        Else
            TiltCamera()
            Return True
        End If
    End Function

    ''' <summary>
    ''' The angles come back through ByRef arguments and are split into 20 equal increments stored
    ''' with a counter of 20, so the total of all steps equals the measured angles. _ZoomIsBusy is
    ''' set alongside them.
    ''' </summary>
    Public Sub TiltCamera()
        Dim xAngleTilt As Double = 0
        Dim xAngleNeig As Double = 0

        _ModelView.GetCameraToZeichenkreuzAxis(xAngleTilt, xAngleNeig)

        _ZoomIsBusy = True
        _TiltAxisWait = 20
        _TiltAxisDelWinkel = xAngleTilt / 20
        _TiltAxisDelNeigung = xAngleNeig / 20
    End Sub
#End Region

    ''' <summary>
    ''' The model view is refreshed first, so that a replayed mouse event works on the updated
    ''' state.
    ''' </summary>
    Public Sub FunctionDraw(pUpdateMouseClick As Boolean)


        _ModelView.FunctionDraw()


        If pUpdateMouseClick Then
            ' Setting -1 clears the remembered selection type, so the replay below is not treated
            ' as the same selection as before.
            _MouseSelectPrevType = -1

            Dim xBrakeToken As Boolean = False
            Dim xDrawAgain As Boolean = False
            Dim xNoMoreUseToken As Boolean = False
            ' Replays an event at the last stored cursor position; the brake, redraw and
            ' no-more-use results it returns are ignored here.
            Mouse_Click_or_Move(True, _PrevMouseX, _PrevMouseY, xBrakeToken, xDrawAgain, xNoMoreUseToken, False, False)

        End If
    End Sub

    ''' <summary>
    ''' The arrays and middle coordinates are filled by the model view; when it reports failure the
    ''' function returns its default value False.
    ''' </summary>
    Public Function ZeichenkreuzGetPosition(ByRef pMiddleX As Double, ByRef pMiddleY As Double, ByRef pY As Double(), ByRef pX As Double()) As Boolean
        If _ModelView.ZeichenkreuzGetPosition(pMiddleX, pMiddleY, pY, pX) Then
            ZeichenkreuzGetPosition = True
        Else

        End If
    End Function
End Class
