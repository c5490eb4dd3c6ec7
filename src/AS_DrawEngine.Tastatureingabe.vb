' Turns one input from the drawing interface (a key value, the index of the sending control and
' its text) into changes to the engine's state for the active function. The main targets are the
' working coordinate cross (_CurrKreuzCoord), its angles and the entity being drawn.
' KeyOrButtonInput parses the text once, then branches on the key value, then on
' AS_FunktionsManger's function type and draw status, and finally on the sender index. The
' branches change shared fields such as _Angle, _AngleCurr, _CurrDrawLength and
' _Axis3PunkteStatus, and they pass geometry to CreateEntity, Mouse_Click_or_Move, SetCurrPlan and
' the model view. The ByRef flags tell the caller what to refresh, and the return value says
' whether anything needs refreshing.
Imports System
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Windows
Imports System.Windows.Forms
Imports System.Drawing
Imports Tao.OpenGl

Partial Public Class AS_DrawEngine

#Region "  InputCoord "

    ''' <summary>
    ''' Returns True when at least one of pUpdateDisplay, pUpdateControls or pUpdatePosition was
    ''' set. Those three are cleared on entry, while pSetAxisMode and pUpdateFunktionForm are
    ''' written only by some branches and otherwise keep the caller's values. pSenderIndex is a
    ''' String but is compared with numbers, so VB converts it to a number at each comparison it
    ''' reaches, and a non-numeric index throws there.
    ''' </summary>
    Public Function KeyOrButtonInput(ByVal pSenderIndex As String, ByVal pText As String, ByVal pKeyValue As Integer, _
                                 ByRef pUpdateDisplay As Boolean, ByRef pUpdateControls As Boolean, ByRef pUpdatePosition As Boolean, ByRef pSetAxisMode As Byte, _
                                 ByRef pUpdateFunktionForm As Boolean) As Boolean
        ' Holds the parsed input, which each branch reads as a length, a coordinate or an angle on
        ' the same scale as _Angle (wrapped at ±180).
        Dim tAntwort As Double
        ' In the length and move branches tSin receives the cosine and tCos the sine of the angle,
        ' so (tSin, tCos) is the unit direction along that angle; only the tilt branches for
        ' senders 22, 3 and 4 fill them with the sine and cosine their names suggest.
        Dim tSin As Double
        Dim tCos As Double
        Dim tNeueKoord As AS_Point3d
        ' Like tSin/tCos, these receive the cosine and the sine of _AngleCurr respectively.
        Dim tSinCurr As Double
        Dim tCosCurr As Double
        Dim tNeueKoord2 As AS_Point3d
        ' Receive the cosine and the sine of the direction angle in the global XY plane for the
        ' sender 3/4 branch.
        Dim tSinX As Double
        Dim tCosY As Double

        ' The first pair is passed ByRef to CreateEntity; blankInput4 decides whether FunctionDraw
        ' runs at the end.
        Dim blankInputXY As Boolean
        Dim blankInputZ As Boolean
        Dim blankInput3 As Boolean
        Dim blankInput4 As Boolean
        Dim tPoint2d As AS_Point2d
        Dim bcUpdateReturn As Boolean
        Dim bcLeftRightReturn As Boolean
        Dim bcInputOffset As Boolean
        ' bcResetZ is handed to the final FunctionDraw call; bcLengthZero tells CreateEntity that
        ' the entered length is below tolerance.
        Dim bcResetZ As Boolean
        Dim bcLengthZero As Boolean

        ' The text is parsed once, before any branch. Branches that treat it as a length or
        ' coordinate divide by AS_Static.InputMassStab to get model units.
        tAntwort = Mathe.ToDouble(pText)
        ' Cleared so the result reflects only what this call changed.
        pUpdateDisplay = False
        pUpdateControls = False
        pUpdatePosition = False
        bcResetZ = False
        blankInput3 = False

        ' Starts True so FunctionDraw runs at the end unless a branch replays the mouse position
        ' instead.
        blankInput4 = True
        ' Key 15 leaves axis Z move, key 14 carries on/off inputs where pText "1" means on, key 13
        ' carries typed values, and -1 to -3 carry lengths.
        Select Case pKeyValue
            Case 15

                Select Case AS_FunktionsManger.FunktionType
                    Case AS_FunktionsManger.AS_FunktionType.Axis
                        ' Key 15 acts only for the Axis function with sender 1; it ends Z move and
                        ' returns to plain Draw status.
                        If pSenderIndex = 1 Then
                            _AxisIsMoveZ = False
                            AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Draw
                            ' A three-point axis definition still waiting for its second or third
                            ' point falls back to the first, so the next pick starts the sequence
                            ' over.
                            If _Axis3PunkteStatus = AS_Axis3Punkte.Point2 OrElse _Axis3PunkteStatus = AS_Axis3Punkte.Point3 Then
                                _Axis3PunkteStatus = AS_Axis3Punkte.Point1
                            End If
                            AS_FunktionsManger.Draw_IsStatusMove = False
                            pUpdateControls = True
                            blankInput4 = True
                            pUpdatePosition = True
                            pUpdateDisplay = True
                        End If
                End Select


            Case 14
                Select Case AS_FunktionsManger.FunktionType
                    Case AS_FunktionsManger.AS_FunktionType.Messen

                        ' The measuring status is switched only while measuring is active (Status
                        ' above 0): "1" sets 2 and any other text sets 0. bcResetZ makes the final
                        ' FunctionDraw receive True, and this is the only branch that sets it.
                        If pSenderIndex = 0 Then
                            If AS_FunktionsManger.MessenProperties.Status > 0 Then
                                If pText = "1" Then
                                    AS_FunktionsManger.MessenProperties.Status = 2
                                Else
                                    AS_FunktionsManger.MessenProperties.Status = 0
                                End If
                                pUpdateControls = True
                                bcResetZ = True
                                pUpdateDisplay = True

                            End If
                        End If

                    Case AS_FunktionsManger.AS_FunktionType.Axis


                        ' Each Axis sender from 5 to 12 drives one setting. Senders 5 and 6 select
                        ' waiting for the second or third point, and any text other than "1"
                        ' returns to the first point.
                        If pSenderIndex = 5 Then
                            If pText = "1" Then
                                _Axis3PunkteStatus = AS_Axis3Punkte.Point2
                            Else
                                _Axis3PunkteStatus = AS_Axis3Punkte.Point1
                            End If
                            pUpdateControls = True
                        ElseIf pSenderIndex = 6 Then
                            If pText = "1" Then
                                _Axis3PunkteStatus = AS_Axis3Punkte.Point3
                            Else
                                _Axis3PunkteStatus = AS_Axis3Punkte.Point1
                            End If
                            pUpdateControls = True
                        ElseIf pSenderIndex = 7 Then
                            If pText = "1" Then
                                _AxisIsAutoTilt = True
                            Else
                                _AxisIsAutoTilt = False
                            End If
                            pUpdateControls = True
                        ElseIf pSenderIndex = 8 Then
                            If pText = "1" Then
                                _ModelView.IsSchnittTiefe = True
                            Else
                                _ModelView.IsSchnittTiefe = False
                            End If
                            pUpdateControls = True
                        ElseIf pSenderIndex = 9 Then
                            ' Switching Z move on also leaves move status and returns to Draw, so
                            ' a following key-13 value is not taken as an in-plane origin move.
                            If pText = "1" Then
                                _AxisIsMoveZ = True
                                AS_FunktionsManger.Draw_IsStatusMove = False
                                AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Draw
                            Else
                                _AxisIsMoveZ = False
                            End If
                            ' Whether Z move is turned on or off, a pending second or third axis
                            ' point is reset to the first.
                            If _Axis3PunkteStatus = AS_Axis3Punkte.Point2 OrElse _Axis3PunkteStatus = AS_Axis3Punkte.Point3 Then
                                _Axis3PunkteStatus = AS_Axis3Punkte.Point1
                            End If
                            pUpdateControls = True
                            blankInput4 = True
                            pUpdatePosition = True
                            pUpdateDisplay = True
                        ElseIf pSenderIndex = 10 Then
                            If pText = "1" Then
                                _AxisShowWinkelInput = True
                            Else
                                _AxisShowWinkelInput = False
                            End If
                            pUpdateControls = True
                        ElseIf pSenderIndex = 11 Then
                            ' Sender 11 acts only on "1"; any other text sets no flag, so the call
                            ' returns False.
                            If pText = "1" Then
                                _Axis3PunkteStatus = AS_Axis3Punkte.Point1
                                pUpdateControls = True
                                blankInput4 = True
                                pUpdatePosition = True
                                pUpdateDisplay = True
                            Else
                            End If
                        ElseIf pSenderIndex = 12 Then
                            ' "1" restarts three-point input at Point1, other text leaves
                            ' three-point mode (None); controls are refreshed either way.
                            If pText = "1" Then
                                _Axis3PunkteStatus = AS_Axis3Punkte.Point1
                            Else
                                _Axis3PunkteStatus = AS_Axis3Punkte.None
                                pUpdateControls = True
                                blankInput4 = True
                                pUpdatePosition = True
                                pUpdateDisplay = True
                            End If
                            pUpdateControls = True
                        End If

                    ' The Platte function type ignores key 14.
                    Case AS_FunktionsManger.AS_FunktionType.Platte

                    Case Else
                        Select Case AS_FunktionsManger.DrawStatus
                            Case AS_FunktionsManger.AS_DrawStatus.Draw
                                ' Sender 4 switches DiagonalOffsetIsBreite for Stab or Platte;
                                ' other functions only get the mouse replay.
                                If pSenderIndex = 4 Then
                                    If pText = "1" Then
                                        If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Stab Then
                                            AS_FunktionsManger.StabProperties.DiagonalOffsetIsBreite = True
                                        ElseIf AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Platte Then
                                            AS_FunktionsManger.PlateProperties.DiagonalOffsetIsBreite = True
                                        End If
                                    Else
                                        If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Stab Then
                                            AS_FunktionsManger.StabProperties.DiagonalOffsetIsBreite = False
                                        ElseIf AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Platte Then
                                            AS_FunktionsManger.PlateProperties.DiagonalOffsetIsBreite = False
                                        End If
                                    End If
                                    bcUpdateReturn = False
                                    ' Replays the last mouse position through Mouse_Click_or_Move
                                    ' so the preview is rebuilt with the new setting without the
                                    ' mouse moving; the caller's pUpdateControls and
                                    ' pUpdateDisplay are passed through to it.
                                    Mouse_Click_or_Move(True, _PrevMouseX, _PrevMouseY, bcUpdateReturn, pUpdateControls, pUpdateDisplay, False, False)
                                    ' Cleared so the final FunctionDraw is skipped after the
                                    ' replay.
                                    blankInput4 = False
                                    pUpdateDisplay = True
                                End If

                        End Select
                End Select

            Case 13
                Select Case AS_FunktionsManger.FunktionType
                    Case AS_FunktionsManger.AS_FunktionType.Axis
                        ' In Angle status the value becomes the drawing angle; sender 12 makes it
                        ' relative by adding the current _Angle.
                        If AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle Then
                            If pSenderIndex = 12 Then
                                tAntwort = _Angle + tAntwort
                            End If
                            ' Values beyond ±360 are reset to 0, then the rest is wrapped into
                            ' (-180, 180] with ±180 mapped to 180. For example 270 gives -90, -200
                            ' gives 160, 400 gives 0, and a relative 30 on an _Angle of 170 gives
                            ' 200, then -160.
                            If tAntwort > 360 + AS_Static.MatheToleranz OrElse tAntwort < -360 - AS_Static.MatheToleranz Then
                                tAntwort = 0.0
                            End If
                            If Mathe.EqualsValue(tAntwort, 180, AS_Static.MatheToleranz) OrElse Mathe.EqualsValue(tAntwort, -180, AS_Static.MatheToleranz) Then
                                tAntwort = 180
                            ElseIf tAntwort > 180 Then
                                tAntwort -= 360
                            ElseIf tAntwort < -180 Then
                                tAntwort += 360
                            End If
                            ' The base angle and the current segment angle both take the result,
                            ' and the status returns to Draw.
                            _Angle = tAntwort : _AngleCurr = tAntwort
                            AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Draw
                            pUpdateControls = True
                            pUpdateDisplay = True
                        ElseIf AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Draw AndAlso AS_FunktionsManger.Draw_IsStatusMove Then

                            tAntwort = tAntwort / AS_Static.InputMassStab
                            ' The origin moves by d·(cos a·VektorX + sin a·VektorY), so with
                            ' _AngleCurr at 90 it moves d along VektorY and with 0 it moves d
                            ' along VektorX.
                            tSin = Mathe.Cos(_AngleCurr)
                            tCos = Mathe.Sin(_AngleCurr)
                            _CurrKreuzCoord.Origin = New AS_Point3d(_CurrKreuzCoord.Origin.X + tAntwort * tSin * _CurrKreuzCoord.VektorX.X + tAntwort * tCos * _CurrKreuzCoord.VektorY.X, _
                                                                _CurrKreuzCoord.Origin.Y + tAntwort * tSin * _CurrKreuzCoord.VektorX.Y + tAntwort * tCos * _CurrKreuzCoord.VektorY.Y, _
                                                                _CurrKreuzCoord.Origin.Z + tAntwort * tSin * _CurrKreuzCoord.VektorX.Z + tAntwort * tCos * _CurrKreuzCoord.VektorY.Z)
                            ' After each move the current angle turns by 90° and is wrapped: 90
                            ' becomes 180, 120 becomes 210, then -150. One subtraction is enough
                            ' because the angle was at most 180 before adding 90.
                            _AngleCurr += 90.0

                            If Abs(_AngleCurr - 180.0) < AS_Static.MatheToleranz Then
                                _AngleCurr = 180.0
                            ElseIf _AngleCurr > 180.0 Then
                                _AngleCurr = _AngleCurr - 360.0
                            End If

                            ' Leaves move status and pushes only the new origin to the plan, then
                            ' zooms to fit and drops the preview vertices and preview text.
                            AS_FunktionsManger.Draw_IsStatusMove = False
                            SetCurrPlan(True)
                            _ModelView.ZoomToFit(0.97, AS_Static.ScreenMargin3D, AS_Static.ScreenMarginOrtho, 1, Nothing)
                            glPreviewVertexesCount = 0 : _ModelView.TextPreview = Nothing

                            pUpdateControls = True
                            pUpdatePosition = True
                            pUpdateDisplay = True


                        ElseIf pSenderIndex = 2 Then

                            ' Sender 2 sets the origin's global Z absolutely and keeps X and Y;
                            ' the caller receives axis mode 2 and Z move ends.
                            tAntwort = tAntwort / AS_Static.InputMassStab
                            _CurrKreuzCoord.Origin = New AS_Point3d(_CurrKreuzCoord.Origin.X, _CurrKreuzCoord.Origin.Y, tAntwort)
                            SetCurrPlan(True)
                            _ModelView.ZoomToFit(0.9, AS_Static.ScreenMargin3D, AS_Static.ScreenMarginOrtho, 1, Nothing)
                            pSetAxisMode = 2

                            _AxisIsMoveZ = False

                            pUpdateControls = True
                            pUpdatePosition = True
                            pUpdateDisplay = True


                        ElseIf pSenderIndex = 14 Then
                            ' Sender 14 shifts the origin by the distance along the cross's own
                            ' VektorZ, relative to the current origin.
                            tAntwort = tAntwort / AS_Static.InputMassStab
                            _CurrKreuzCoord.Origin = New AS_Point3d(_CurrKreuzCoord.Origin.X + tAntwort * _CurrKreuzCoord.VektorZ.X, _
                                                                _CurrKreuzCoord.Origin.Y + tAntwort * _CurrKreuzCoord.VektorZ.Y, _
                                                                _CurrKreuzCoord.Origin.Z + tAntwort * _CurrKreuzCoord.VektorZ.Z)
                            SetCurrPlan(True)
                            _ModelView.ZoomToFit(0.9, AS_Static.ScreenMargin3D, AS_Static.ScreenMarginOrtho, 1, Nothing)

                            pSetAxisMode = 2

                            _AxisIsMoveZ = False

                            pUpdateControls = True
                            pUpdatePosition = True
                            pUpdateDisplay = True
                        ElseIf pSenderIndex = 8 Then

                            ' Sender 8 rebuilds the cross from the point one unit above the origin
                            ' in global Z and the origin itself. Both angles reset to 0, and the
                            ' whole plan is updated (SetCurrPlan False) because the axes changed.
                            tNeueKoord = New AS_Point3d(_CurrKreuzCoord.Origin.X + 0.0, _
                                                        _CurrKreuzCoord.Origin.Y + 0.0, _
                                                        _CurrKreuzCoord.Origin.Z + 1.0)

                            _CurrKreuzCoord = New AS_CoordinatenSystem(tNeueKoord, _CurrKreuzCoord.Origin, AS_Static.MatheToleranz)
                            SetCurrPlan(False)
                            _Angle = 0 : _AngleCurr = 0
                            pSetAxisMode = 2
                            ' The camera is tilted only when auto tilt was switched on through
                            ' Axis sender 7.
                            If _AxisIsAutoTilt Then TiltCamera()
                            pUpdateControls = True
                            pUpdateDisplay = True

                        ElseIf pSenderIndex = 22 Then
                            ' Sender 22 tilts the cross by the entered angle t: the new point is
                            ' origin + sin t·(cos c·VektorX + sin c·VektorY) + cos t·VektorZ, with
                            ' c = _AngleCurr. For example t = 0 keeps the current Z direction, and
                            ' t = 90 with c = 0 gives origin + VektorX.
                            tSin = Mathe.Sin(tAntwort) : tCos = Mathe.Cos(tAntwort)
                            tSinCurr = Mathe.Cos(_AngleCurr) : tCosCurr = Mathe.Sin(_AngleCurr)
                            tNeueKoord2 = New AS_Point3d(_CurrKreuzCoord.Origin.X + tSin * tSinCurr * _CurrKreuzCoord.VektorX.X + tSin * tCosCurr * _CurrKreuzCoord.VektorY.X + tCos * _CurrKreuzCoord.VektorZ.X, _
                                                        _CurrKreuzCoord.Origin.Y + tSin * tSinCurr * _CurrKreuzCoord.VektorX.Y + tSin * tCosCurr * _CurrKreuzCoord.VektorY.Y + tCos * _CurrKreuzCoord.VektorZ.Y, _
                                                        _CurrKreuzCoord.Origin.Z + tSin * tSinCurr * _CurrKreuzCoord.VektorX.Z + tSin * tCosCurr * _CurrKreuzCoord.VektorY.Z + tCos * _CurrKreuzCoord.VektorZ.Z)
                            _CurrKreuzCoord = New AS_CoordinatenSystem(tNeueKoord2, _CurrKreuzCoord.Origin, AS_Static.MatheToleranz)
                            SetCurrPlan(False)
                            _Angle = 0 : _AngleCurr = 0
                            pSetAxisMode = 2
                            If _AxisIsAutoTilt Then TiltCamera()
                            pUpdateControls = True
                            pUpdateDisplay = True
                        ElseIf pSenderIndex = 3 OrElse _
                                    pSenderIndex = 4 Then
                            ' GetAxisAngles fills both angles ByRef. This branch uses tZ0 as the
                            ' direction angle in the global XY plane and tZ1 as the angle above
                            ' that plane; sender 3 replaces the latter with the input and sender 4
                            ' the former.
                            Dim tZ0 As Double = 0.0 : Dim tZ1 As Double = 0.0
                            _CurrKreuzCoord.GetAxisAngles(tZ0, tZ1)

                            tSin = Mathe.Sin(tAntwort) : tCos = Mathe.Cos(tAntwort)
                            tSinX = Mathe.Cos(tZ0) : tCosY = Mathe.Sin(tZ0)
                            If pSenderIndex = 4 Then
                                tSin = Mathe.Sin(tZ1) : tCos = Mathe.Cos(tZ1)
                                tSinX = Mathe.Cos(tAntwort) : tCosY = Mathe.Sin(tAntwort)
                            End If

                            ' The point is origin + (cos e·cos h, cos e·sin h, sin e) in global
                            ' coordinates. For example e = 90 gives the point straight above the
                            ' origin whatever h is, and e = 0, h = 0 gives origin + (1, 0, 0).
                            tNeueKoord = New AS_Point3d(_CurrKreuzCoord.Origin.X + tCos * tSinX, _
                                                        _CurrKreuzCoord.Origin.Y + tCos * tCosY, _
                                                        _CurrKreuzCoord.Origin.Z + tSin)
                            _CurrKreuzCoord = New AS_CoordinatenSystem(tNeueKoord, _CurrKreuzCoord.Origin, AS_Static.MatheToleranz)
                            SetCurrPlan(False)
                            _Angle = 0 : _AngleCurr = 0
                            If _AxisIsAutoTilt Then TiltCamera()
                            pUpdateControls = True
                            pUpdateDisplay = True

                        End If

                    Case Else
                        Select Case AS_FunktionsManger.FunktionType
                            Case AS_FunktionsManger.AS_FunktionType.Axis

                            Case Else
                                Select Case AS_FunktionsManger.DrawStatus
                                    Case AS_FunktionsManger.AS_DrawStatus.Draw
                                        ' Sender 2 does nothing in Draw status for non-axis
                                        ' functions.
                                        If pSenderIndex = 2 Then

                                        ElseIf pSenderIndex = 3 Then
                                            ' Sender 3 flips the side (_LeftRight is negated) and
                                            ' replays the mouse so the preview follows.
                                            _LeftRight = -_LeftRight

                                            bcLeftRightReturn = False
                                            Mouse_Click_or_Move(True, _PrevMouseX, _PrevMouseY, bcLeftRightReturn, pUpdateControls, pUpdateDisplay, False, False)
                                            blankInput4 = False
                                            pUpdateDisplay = True
                                        ElseIf pSenderIndex = 5 Then
                                            If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Stab Then
                                                ' Sender 5 stores the diagonal offset in model units
                                                ' for Stab or Platte.
                                                AS_FunktionsManger.StabProperties.DiagonalOffset = tAntwort / AS_Static.InputMassStab
                                            ElseIf AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Platte Then
                                                AS_FunktionsManger.PlateProperties.DiagonalOffset = tAntwort / AS_Static.InputMassStab
                                            End If
                                            bcInputOffset = False
                                            Mouse_Click_or_Move(True, _PrevMouseX, _PrevMouseY, bcInputOffset, pUpdateControls, pUpdateDisplay, False, False)
                                            ' 0 converts to False, so FunctionDraw is skipped here
                                            ' as in the other replay branches.
                                            blankInput4 = 0
                                            pUpdateDisplay = True
                                        Else
                                            ' Any other sender gives a length along the current
                                            ' angle.
                                            tAntwort = tAntwort / AS_Static.InputMassStab
                                            tSin = Mathe.Cos(_AngleCurr) : tCos = Mathe.Sin(_AngleCurr)

                                            ' In move status the origin moves and the angle turns
                                            ' exactly as in the Axis move branch.
                                            If AS_FunktionsManger.Draw_IsStatusMove Then
                                                _CurrKreuzCoord.Origin = New AS_Point3d(_CurrKreuzCoord.Origin.X + tAntwort * tSin * _CurrKreuzCoord.VektorX.X + tAntwort * tCos * _CurrKreuzCoord.VektorY.X, _
                                                                                    _CurrKreuzCoord.Origin.Y + tAntwort * tSin * _CurrKreuzCoord.VektorX.Y + tAntwort * tCos * _CurrKreuzCoord.VektorY.Y, _
                                                                                    _CurrKreuzCoord.Origin.Z + tAntwort * tSin * _CurrKreuzCoord.VektorX.Z + tAntwort * tCos * _CurrKreuzCoord.VektorY.Z)
                                                _AngleCurr += 90.0


                                                If Abs(_AngleCurr - 180.0) < AS_Static.MatheToleranz Then
                                                    _AngleCurr = 180.0
                                                ElseIf _AngleCurr > 180.0 Then
                                                    _AngleCurr = _AngleCurr - 360.0
                                                End If
                                                AS_FunktionsManger.Draw_IsStatusMove = False
                                                SetCurrPlan(True)
                                                _ModelView.ZoomToFit(0.97, AS_Static.ScreenMargin3D, AS_Static.ScreenMarginOrtho, 1, Nothing)

                                                _ModelView.TextPreview = Nothing
                                                glPreviewVertexesCount = 0
                                                pUpdateControls = True
                                                pUpdatePosition = True
                                                pUpdateDisplay = True

                                            Else
                                                Select Case AS_FunktionsManger.Funktion
                                                    Case AS_FunktionsManger.AS_Funktion.Text, AS_FunktionsManger.AS_Funktion.Bemassung
                                                        ' Text and Bemassung measure along the base _Angle
                                                        ' instead of _AngleCurr.
                                                        tSin = Mathe.Cos(_Angle) : tCos = Mathe.Sin(_Angle)
                                                End Select


                                                ' tPoint2d is the end offset in plane coordinates,
                                                ' and the last vector is the direction turned 90°
                                                ' counterclockwise. For angle 90 and length L this
                                                ' gives (0, L), direction (0, 1) and normal (-1, 0).
                                                tPoint2d = New AS_Point2d(tAntwort * tSin, tAntwort * tCos)
                                                blankInput3 = False
                                                blankInputXY = False
                                                glPreviewVertexesCount = 0
                                                CreateEntity(blankInput3, blankInputXY, tPoint2d, New AS_Vector2d(tSin, tCos), New AS_Vector2d(-tCos, tSin), pUpdateControls, pUpdatePosition, pUpdateDisplay, pUpdateFunktionForm, False)

                                                Select Case AS_FunktionsManger.Funktion
                                                    Case AS_FunktionsManger.AS_Funktion.Text, AS_FunktionsManger.AS_Funktion.Bemassung
                                                        ' A Text or Bemassung input at status 0 advances to
                                                        ' status 1, and the function form is asked to
                                                        ' refresh.
                                                        If AS_FunktionsManger.TextProperties.Status = 0 Then
                                                            AS_FunktionsManger.TextProperties.Status = 1
                                                            pUpdateControls = True
                                                            pUpdateFunktionForm = True
                                                        End If
                                                End Select

                                            End If
                                        End If


                                    Case AS_FunktionsManger.AS_DrawStatus.Angle

                                        ' Same relative handling and wrap as the Axis Angle
                                        ' branch, for example 170 plus a relative 30 ends at -160.
                                        If pSenderIndex = 12 Then
                                            tAntwort = _Angle + tAntwort
                                        End If
                                        If tAntwort > 360 + AS_Static.MatheToleranz OrElse tAntwort < -360 - AS_Static.MatheToleranz Then
                                            tAntwort = 0.0
                                        End If
                                        If Mathe.EqualsValue(tAntwort, 180, AS_Static.MatheToleranz) OrElse Mathe.EqualsValue(tAntwort, -180, AS_Static.MatheToleranz) Then
                                            tAntwort = 180
                                        ElseIf tAntwort > 180 Then
                                            tAntwort -= 360
                                        ElseIf tAntwort < -180 Then
                                            tAntwort += 360
                                        End If
                                        _Angle = tAntwort : _AngleCurr = tAntwort
                                        AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Draw
                                        pUpdateControls = True
                                        pUpdateDisplay = True

                                End Select
                        End Select

                End Select
            ' Length keys are ignored for Axis. -2 and -3 reuse _CurrDrawLength, which is already
            ' in model units and so is not divided; -1 takes the scaled text.
            Case -3, -2, -1
                Select AS_FunktionsManger.FunktionType
                    Case AS_FunktionsManger.AS_FunktionType.Axis

                    Case Else
                        If pKeyValue = -2 OrElse _
                            pKeyValue = -3 Then
                            tAntwort = _CurrDrawLength
                        Else
                            tAntwort = tAntwort / AS_Static.InputMassStab
                        End If
                        ' Direction as (cos, sin) of _AngleCurr, or of _Angle for Text and
                        ' Bemassung, like the key-13 length branch.
                        tSin = Mathe.Cos(_AngleCurr) : tCos = Mathe.Sin(_AngleCurr)
                        Select Case AS_FunktionsManger.Funktion
                            Case AS_FunktionsManger.AS_Funktion.Text, AS_FunktionsManger.AS_Funktion.Bemassung
                                tSin = Mathe.Cos(_Angle) : tCos = Mathe.Sin(_Angle)
                        End Select

                        Select Case AS_FunktionsManger.DrawStatus
                            Case AS_FunktionsManger.AS_DrawStatus.Draw
                                ' In move status the length is only stored and shown; nothing is
                                ' created.
                                If AS_FunktionsManger.Draw_IsStatusMove Then
                                    _CurrDrawLength = tAntwort
                                    pUpdateDisplay = True
                                Else

                                    bcLengthZero = False

                                    ' Lengths below IdentischToleranz, negative ones included, are
                                    ' flagged as zero length for CreateEntity.
                                    If tAntwort < AS_Static.IdentischToleranz Then
                                        bcLengthZero = True
                                    End If

                                    tPoint2d = New AS_Point2d(tAntwort * tSin, tAntwort * tCos)
                                    blankInput3 = True
                                    blankInputZ = False
                                    _CurrDrawLength = tAntwort

                                    ' The length is stored in any case, but an entity is created
                                    ' only once the graphic display has started.
                                    If AS_FunktionsManger.GraficDisplayHasStarted Then

                                        ' Both preview buffers and the preview text are emptied
                                        ' before CreateEntity builds the new state.
                                        glPreviewVertexesCount = 0 : glPreviewScaledVertexesCount = 0
                                        _ModelView.TextPreview = Nothing

                                        CreateEntity(blankInput3, blankInputZ, tPoint2d, _
                                                     New AS_Vector2d(tSin, tCos), New AS_Vector2d(-tCos, tSin), _
                                                     pUpdateControls, pUpdatePosition, pUpdateDisplay, False, bcLengthZero)

                                        ' Key -3 skips the preview rebuild here and, below, the
                                        ' final FunctionDraw as well.
                                        If pUpdateDisplay AndAlso Not pKeyValue = -3 Then
                                            _ModelView.UpdatePreview()
                                            _ModelView.UpdatePreviewScaled()
                                        End If
                                    End If
                                End If
                        End Select

                End Select
        End Select

        ' Returns True if any refresh flag is set. FunctionDraw runs only for a display refresh,
        ' not for key -3, and only when no branch cleared blankInput4.
        If pUpdateDisplay OrElse pUpdateControls OrElse pUpdatePosition Then
            If pUpdateDisplay AndAlso Not pKeyValue = -3 Then
                If blankInput4 Then FunctionDraw(bcResetZ)
            End If
            Return True
        Else
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Passes the cross to the model view's plan: True after the origin alone moved, False after
    ''' the axes were rebuilt.
    ''' </summary>
    Private Sub SetCurrPlan(ByVal pOnlyOrigin As Boolean)
        _ModelView.SetCurrPlan(pOnlyOrigin)
    End Sub

    ''' <summary>
    ''' Disables every draw-line list except the last, which is enabled. With a count of 4, lists 0
    ''' to 2 are off and 3 is on; with a count of 1 the loop is empty and only list 0 is enabled;
    ''' the count must be at least 1 for the final index to be valid.
    ''' </summary>
    Private Sub ReSet_ListEnabled()
        For I As Integer = 0 To glDrawLines_ListStartsCount - 2
            glDrawLines_ListEnabled(I) = False
        Next
        glDrawLines_ListEnabled(glDrawLines_ListStartsCount - 1) = True
    End Sub

End Class
