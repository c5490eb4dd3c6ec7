' Handles one mouse click or move in the drawing view and routes it by the function mode held in
' AS_FunktionsManger, which it both reads and updates. In measure mode, clicks alternately store a
' first and a second pick (point, line or face) and compute the result after the second. In axis
' mode, one, two or three picks place and orient the drawing cross, with preview lines drawn while
' the mouse moves. Otherwise, a clicked line sets the drawing angle, or the mouse position in the
' cross's plane drives previews and entity creation through CreateEntity. Preview buffers are
' emptied at the start and handed to the model view at the end, and the ByRef flags tell the
' caller what to refresh.
Imports CyviNor.AS_Structs
Imports Tao.OpenGl
Imports System.Drawing

Partial Public Class AS_DrawEngine

	' Parameter

	Public Sub Mouse_Click_or_Move_Draw(ByVal pIsMouseMove As Boolean, ByVal pIsPoint As Boolean, ByVal pIslinie As Boolean, ByVal pPoint As AS_Point3d, ByVal pPointOnEbene3d As AS_Point3d, ByVal pLinieP2 As AS_Point3d, ByVal linieP2_Ebene3d As AS_Point3d, ByVal pLinieP1 As AS_Point3d, ByVal linieP1_Ebene3d As AS_Point3d, ByVal pLotPoint As AS_Point3d, ByVal pLotPointFound As Boolean, ByRef pUpdateDisplay As Boolean, ByRef pUpdateControls As Boolean, ByRef pSetPosition As Boolean, ByVal pKoordPointFound As Boolean, ByVal pMouseKoordPoint As AS_Point3d, ByVal linieP1_EbeneX As Double, ByVal linieP1_EbeneY As Double, ByVal linieP2_EbeneX As Double, ByVal linieP2_EbeneY As Double, ByVal pX As Double, ByVal pY As Double, ByVal pVectorOnEbene As AS_Vector2d, ByRef pResumeFunction As Boolean, ByVal pIsFace As Boolean, ByVal pFaceVektor As AS_Vector3d, ByRef pUpdateFunctionForm As Boolean)
		' Receives the intersection found by KreuzungsPunkt2d. If no intersection is computed it
		' stays (0,0), and the move preview then draws nothing over a line.
		Dim lCurrVekX As Double = 0
		Dim lCurrVekY As Double = 0

		' Unit direction of the current drawing angle in the cross plane. _AngleCurr is in
		' degrees, as the ±180 wrapping further down shows.
		Dim lCosA As Double = Mathe.Cos(_AngleCurr)
		Dim lSinA As Double = Mathe.Sin(_AngleCurr)

		' Stores the raw mouse coordinates before pX/pY are overwritten with cross-plane
		' coordinates in the draw branch.
		_PrevMouseX = pX
		_PrevMouseY = pY

		' Both preview buffers are rebuilt from scratch on each call, so a branch that adds
		' nothing leaves an empty preview.
		AS_DrawEngine.glPreviewVertexesCount = 0

		AS_DrawEngine.glPreviewScaledVertexesCount = 0

		Dim pMouseKreuzKoord As AS_Point2d

		If AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Messen Then
			If Not pIsMouseMove Then
				' Status 0 or 1 means the next click is the first pick, and 2 means it is the
				' second. After the second pick the status returns to 1, so picks keep
				' alternating.
				Select Case AS_FunktionsManger.MessenProperties.Status
					Case 0, 1
						AS_FunktionsManger.MessenProperties.Status = 2
						If pIsPoint Then
							AS_FunktionsManger.MessenProperties.MessPunkt1_Type = AS_FunktionsManger.AS_MessP_Type.Point
							AS_FunktionsManger.MessenProperties.MessPunkt1_LineP1 = pPoint
						ElseIf pIslinie Then
							AS_FunktionsManger.MessenProperties.MessPunkt1_Type = AS_FunktionsManger.AS_MessP_Type.Line
							AS_FunktionsManger.MessenProperties.MessPunkt1_LineP1 = pLinieP1
							AS_FunktionsManger.MessenProperties.MessPunkt1_LineP2 = pLinieP2
						Else
							' A face pick reuses the point fields: LineP1 holds the picked point
							' and LineP2 holds the face vector's components.
							AS_FunktionsManger.MessenProperties.MessPunkt1_Type = AS_FunktionsManger.AS_MessP_Type.Plane
							AS_FunktionsManger.MessenProperties.MessPunkt1_LineP1 = pPoint
							AS_FunktionsManger.MessenProperties.MessPunkt1_LineP2 = New AS_Point3d(pFaceVektor.X, pFaceVektor.Y, pFaceVektor.Z)
						End If
					Case 2
						AS_FunktionsManger.MessenProperties.Status = 1
						If pIsPoint Then
							AS_FunktionsManger.MessenProperties.MessPunkt2_Type = AS_FunktionsManger.AS_MessP_Type.Point
							AS_FunktionsManger.MessenProperties.MessPunkt2_LineP1 = pPoint
						ElseIf pIslinie Then
							AS_FunktionsManger.MessenProperties.MessPunkt2_Type = AS_FunktionsManger.AS_MessP_Type.Line
							AS_FunktionsManger.MessenProperties.MessPunkt2_LineP1 = pLinieP1
							AS_FunktionsManger.MessenProperties.MessPunkt2_LineP2 = pLinieP2
						Else
							AS_FunktionsManger.MessenProperties.MessPunkt2_Type = AS_FunktionsManger.AS_MessP_Type.Plane
							AS_FunktionsManger.MessenProperties.MessPunkt2_LineP1 = pPoint
							AS_FunktionsManger.MessenProperties.MessPunkt2_LineP2 = New AS_Point3d(pFaceVektor.X, pFaceVektor.Y, pFaceVektor.Z)
						End If
						' The result is computed only once both picks are stored.
						AS_FunktionsManger.Messen_GetResult()
				End Select
				pUpdateControls = True
			End If

			' The measure preview is redrawn on moves as well as clicks.
			Mouse_Click_or_Move_DrawMessen()
			pUpdateDisplay = True
		Else
			' Axis placement applies only when the function is Axis, the draw status is neither
			' Move nor Angle.
			If Not (AS_FunktionsManger.FunktionType <> AS_FunktionsManger.AS_FunktionType.Axis OrElse AS_FunktionsManger.Draw_IsStatusMove OrElse AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Angle) Then
				' --  
				' Draw Kreuz
				' --
				If pIsMouseMove Then
					' Show Preview
					If Me._Axis3PunkteStatus = AS_Axis3Punkte.Point2 Then
						' With the first point placed, this previews a line from the cross origin
						' to the point under the mouse.
						Me.glPreviewVertex_Add(4, AS_Static.PreviewColor.R, AS_Static.PreviewColor.G, AS_Static.PreviewColor.B)

						Me.glPreviewVertex_Add(0, Me._CurrKreuzCoord.Origin.X, Me._CurrKreuzCoord.Origin.Y, Me._CurrKreuzCoord.Origin.Z)
						Me.glPreviewVertex_Add(2, pMouseKoordPoint.X, pMouseKoordPoint.Y, pMouseKoordPoint.Z)

						pUpdateDisplay = True
					ElseIf Me._Axis3PunkteStatus = AS_Axis3Punkte.Point3 Then
						Dim pPt1 As AS_Point3d
						Dim pPt2 As AS_Point3d

						pPt1 = Me._Axis3Punkte_Punkt1
						pPt2 = Me._Axis3Punkte_Punkt2

						' With two points placed, this previews the triangle P1-mouse, P2-mouse,
						' P2-P1.
						Me.glPreviewVertex_Add(4, AS_Static.PreviewColor.R, AS_Static.PreviewColor.G, AS_Static.PreviewColor.B)

						Me.glPreviewVertex_Add(0, pPt1.X, pPt1.Y, pPt1.Z)
						Me.glPreviewVertex_Add(2, pMouseKoordPoint.X, pMouseKoordPoint.Y, pMouseKoordPoint.Z)
						Me.glPreviewVertex_Add(0, pPt2.X, pPt2.Y, pPt2.Z)
						Me.glPreviewVertex_Add(2, pMouseKoordPoint.X, pMouseKoordPoint.Y, pMouseKoordPoint.Z)
						Me.glPreviewVertex_Add(0, pPt2.X, pPt2.Y, pPt2.Z)
						Me.glPreviewVertex_Add(2, pPt1.X, pPt1.Y, pPt1.Z)

						pUpdateDisplay = True
					End If
				ElseIf pIsPoint Then
					' A face click defines the whole cross from the point and the point offset by
					' the face vector. It then ends axis mode by switching to NonGraphic and
					' asking the caller to resume the previous function.
					If pIsFace Then
						Dim pCoord As AS_CoordinatenSystem

						pCoord = New AS_CoordinatenSystem(New AS_Point3d(pPoint.X + pFaceVektor.X, pPoint.Y + pFaceVektor.Y, pPoint.Z + pFaceVektor.Z), pPoint, AS_Static.IdentischToleranz)

						Me._CurrKreuzCoord = pCoord

						Me.SetCurrPlan(False)

						AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.NonGraphic
						pResumeFunction = True

						If Me._AxisIsAutoTilt Then
							Me.TiltCamera()
						End If

						pUpdateControls = True
						pUpdateDisplay = True
						pSetPosition = True
					Else
						If Me._Axis3PunkteStatus = AS_Axis3Punkte.Point3 Then
							Me.AxisSetPoint3(pPoint, pUpdateControls, pUpdateDisplay, pSetPosition, pResumeFunction)
						ElseIf Me._Axis3PunkteStatus = AS_Axis3Punkte.Point2 Then
							' For a single point, the line runs from the current origin to the
							' picked point, and the origin also serves as the foot point.
							Me.AxisSetPoint2(Me._CurrKreuzCoord.Origin, pPoint, Me._CurrKreuzCoord.Origin, pUpdateControls, pUpdateDisplay, pSetPosition, pResumeFunction)
						Else
							' The first pick only moves the origin and keeps the cross
							' orientation. It then advances Point1 to Point2, so the next pick
							' sets the direction.
							Me._CurrKreuzCoord.Origin = pPoint

							Me.SetCurrPlan(True)

							pUpdateDisplay = True

							pSetPosition = True

							If AS_FunktionsManger.Draw_IsStatusFrei Then
								AS_FunktionsManger.Draw_IsStatusFrei = False
							End If

							If AS_FunktionsManger.Draw_IsStatusMove Then
								AS_FunktionsManger.Draw_IsStatusMove = False
							End If

							If Me._Axis3PunkteStatus = AS_Axis3Punkte.Point1 Then
								Me._Axis3PunkteStatus = AS_Axis3Punkte.Point2
							End If

							pUpdateControls = True
						End If
					End If
				ElseIf pIslinie Then
					' Line picks count only when a perpendicular foot point was found.
					If pLotPointFound Then
						If Me._Axis3PunkteStatus = AS_Axis3Punkte.Point3 Then
							Dim pVekX As Double = 0

							Dim pVekY As Double = 0

							Dim pVekZ As Double = 0

							Dim pVekX2 As Double = 0

							Dim pVekY2 As Double = 0

							Dim pVekZ2 As Double = 0

							' A line is accepted as third input only if both direction vectors can
							' be formed and are parallel. Its midpoint is then used, for example
							' (0,0,0)-(4,2,0) gives (2,1,0).
							If (Mathe.VektorLaengs3d(pLinieP1, pLinieP2, pVekX, pVekY, pVekZ, AS_Static.IdentischToleranz) AndAlso Mathe.VektorLaengs3d(Me._Axis3Punkte_Punkt1, Me._Axis3Punkte_Punkt2, pVekX2, pVekY2, pVekZ2, AS_Static.IdentischToleranz)) Then
								If Mathe.IsVektorInLine(New AS_Vector3d(pVekX, pVekY, pVekZ), New AS_Vector3d(pVekX2, pVekY2, pVekZ2), AS_Static.IdentischToleranz) Then
									Me.AxisSetPoint3(New AS_Point3d((pLinieP1.X + pLinieP2.X) / 2, (pLinieP1.Y + pLinieP2.Y) / 2, (pLinieP1.Z + pLinieP2.Z) / 2), pUpdateControls, pUpdateDisplay, pSetPosition, pResumeFunction)
								End If
							End If
						Else
							' Before the third step, the line ends and foot point go to
							' AxisSetPoint2.
							Me.AxisSetPoint2(pLinieP1, pLinieP2, pLotPoint, pUpdateControls, pUpdateDisplay, pSetPosition, pResumeFunction)
						End If
					End If
				End If
			Else
				Select Case AS_FunktionsManger.DrawStatus
					Case AS_FunktionsManger.AS_DrawStatus.Angle

						If pIslinie Then
							If Not pIsMouseMove Then
								' A click on a line sets the drawing angle. Lines shorter than
								' IdentischToleranz in the plane are ignored.
								If Mathe.Distance(linieP1_EbeneX, linieP1_EbeneY, linieP2_EbeneX, linieP2_EbeneY) > AS_Static.IdentischToleranz Then

									Dim pAngle As Double

									pAngle = Mathe.GetAngle(linieP1_EbeneX, linieP1_EbeneY, linieP2_EbeneX, linieP2_EbeneY)

									' This wraps the angle into (-180,180], with -180 mapped to
									' 180. For example, 270 becomes -90 and -200 becomes 160.
									If Mathe.EqualsValue(pAngle, 180, AS_Static.MatheToleranz) OrElse Mathe.EqualsValue(pAngle, -180, AS_Static.MatheToleranz) Then
										pAngle = 180
									ElseIf pAngle > 180 Then
										pAngle = pAngle - 360
									ElseIf pAngle < -180 Then
										pAngle = pAngle + 360
									End If

									_Angle = pAngle

									_AngleCurr = pAngle

									' Once the angle is set, the mode goes straight to Draw.
									AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Draw

									pUpdateControls = True

									pUpdateDisplay = True

								End If

							End If
						End If
					Case AS_FunktionsManger.AS_DrawStatus.Draw
						If AS_FunktionsManger.Draw_IsStatusPunkteVerbinden Then
							If pKoordPointFound Then
								If pIsMouseMove OrElse pIsPoint Then
									If AS_FunktionsManger.Draw_IsStatusMove Then
										AS_FunktionsManger.Draw_IsStatusMove = False
										pUpdateControls = True
										pUpdateDisplay = True
									End If

									' Gives the mouse point's coordinates along the cross's X and
									' Y axes, relative to its origin.
									pX = Mathe.TransformBy(Me._CurrKreuzCoord.Origin, Me._CurrKreuzCoord.VektorX, pMouseKoordPoint)
									pY = Mathe.TransformBy(Me._CurrKreuzCoord.Origin, Me._CurrKreuzCoord.VektorY, pMouseKoordPoint)

									' A snapped point overrides the raw mouse position.
									If pIsPoint Then
										pX = Mathe.TransformBy(Me._CurrKreuzCoord.Origin, Me._CurrKreuzCoord.VektorX, pPointOnEbene3d)
										pY = Mathe.TransformBy(Me._CurrKreuzCoord.Origin, Me._CurrKreuzCoord.VektorY, pPointOnEbene3d)
									End If

									Dim pLength As Double
									Dim pBreite As Double
									Dim prl As Double

									' Rectangle length, width and _LeftRight are overwritten below
									' to fit the mouse. The Finally block restores them, even if
									' CreateEntity throws.
									pLength = AS_FunktionsManger.RechteckProperties.Length
									pBreite = AS_FunktionsManger.RechteckProperties.Width
									prl = _LeftRight

									Try
										If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Rechteck Then
											Dim pRechteckBreite As Double

											' Measures the mouse component along the drawing
											' direction. For example, with angle 0 and mouse
											' (-3,2) this is -3, which flips the angle to 180,
											' negates cos/sin and gives width 3.
											pRechteckBreite = Mathe.TransformBy(0, 0, lCosA, lSinA, pX, pY)

											Dim pUh As Boolean = False
											If pRechteckBreite < 0 Then
												pUh = True
												_AngleCurr = _AngleCurr + 180

												' Adding 180 keeps the angle at most 360, so only
												' the upper wrap is needed. A value equal to 180
												' within tolerance is snapped to exactly 180.
												If Math.Abs(_AngleCurr - 180) < AS_Static.MatheToleranz Then
													_AngleCurr = 180
												ElseIf _AngleCurr > 180 Then
													_AngleCurr = _AngleCurr - 360
												End If

												lCosA = -lCosA
												lSinA = -lSinA
												pRechteckBreite = -pRechteckBreite

											End If

											AS_FunktionsManger.RechteckProperties.Length = pRechteckBreite

											Dim pRechteckLaenge As Double

											' Measures the component across the direction, signed
											' by _LeftRight. Continuing the example, (0,-1)·(-3,2)
											' = -2 gives length 2, and _LeftRight flips to -1.
											pRechteckLaenge = Mathe.TransformBy(0, 0, -lSinA, lCosA, pX, pY) * _LeftRight

											If pRechteckLaenge < 0 Then
												pUh = True
												pRechteckLaenge = -pRechteckLaenge
												_LeftRight = -_LeftRight
											End If

											AS_FunktionsManger.RechteckProperties.Width = pRechteckLaenge

										Else
											' For bars and plates, the sideways offset is the
											' width (when flagged) plus DiagonalOffset.
											Dim pDiagonalAbstand As Double = 0

											If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Stab Then
												If AS_FunktionsManger.StabProperties.DiagonalOffsetIsBreite Then
													pDiagonalAbstand = AS_FunktionsManger.StabProperties.Width
												End If
												pDiagonalAbstand = pDiagonalAbstand + AS_FunktionsManger.StabProperties.DiagonalOffset
											ElseIf AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Platte Then
												If AS_FunktionsManger.PlateProperties.DiagonalOffsetIsBreite Then
													pDiagonalAbstand = AS_FunktionsManger.PlateProperties.Width
												End If
												pDiagonalAbstand = pDiagonalAbstand + AS_FunktionsManger.PlateProperties.DiagonalOffset
											End If

											If Math.Abs(pDiagonalAbstand) > AS_Static.IdentischToleranz Then
												Dim pRadius As Double

												pRadius = Mathe.Distance(0, 0, pX, pY)

												Dim pWinkelZO As Double

												pWinkelZO = Mathe.GetAngle(0, 0, pX, pY)

												' Arccos needs the offset-to-radius ratio to be at
												' most 1 in size. The 0.01 margin keeps it below 1.
												' Inside that radius the mouse point is used unshifted.
												If pRadius > Math.Abs(pDiagonalAbstand) + 0.01 Then
													Dim pWinkelZY As Double

													Dim pWinkelZO90 As Double

													' The point is shifted so that the mouse ends up at
													' the offset distance from the new line through the
													' origin. For example, with offset 1, _LeftRight 1
													' and mouse (2,0), arccos(0.5)=60 and ZY=30 give
													' (1.5,-0.866), a line the mouse lies exactly 1 away
													' from.
													pWinkelZO90 = Mathe.Arccos(pDiagonalAbstand / pRadius)

													pWinkelZY = -_LeftRight * (pWinkelZO90 - 90) - pWinkelZO

													pY = pY - _LeftRight * pDiagonalAbstand * Mathe.Cos(pWinkelZY)

													pX = pX - _LeftRight * pDiagonalAbstand * Mathe.Sin(pWinkelZY)
												End If
											End If

											Dim pNewLinePX As Double = 0
											Dim pNewLinePY As Double = 0

											' The shifted point is normalised into the drawing
											' direction. If that fails, FunctionDraw is skipped,
											' while CreateEntity below still runs with the
											' unchanged cos/sin.
											If Mathe.VektorLaengs2d(0, 0, pX, pY, pNewLinePX, pNewLinePY) Then
												lCosA = pNewLinePX
												lSinA = pNewLinePY

												Dim pLastAngle As Double

												Dim pLastAngleCurr As Double

												' FunctionDraw reads _Angle/_AngleCurr, so they are
												' set to the mouse direction only for that call and
												' then restored.
												pLastAngle = Me._Angle
												pLastAngleCurr = Me._AngleCurr

												Me._Angle = Mathe.GetAngle(0, 0, lCosA, lSinA)

												Me._AngleCurr = Me._Angle

												FunctionDraw(False)

												Me._Angle = pLastAngle

												Me._AngleCurr = pLastAngleCurr

												pUpdateDisplay = True

											End If
										End If

										pMouseKreuzKoord = New AS_Point2d(pX, pY)

										' The second argument is True here, whereas the
										' non-connecting path further down passes False for a
										' plain preview.
										CreateEntity(pIsMouseMove, True, pMouseKreuzKoord, New AS_Vector2d(lCosA, lSinA), New AS_Vector2d(-lSinA, lCosA), pUpdateControls, pSetPosition, pUpdateDisplay, False, False)
									Finally
										If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Rechteck Then
											AS_FunktionsManger.RechteckProperties.Length = pLength
											AS_FunktionsManger.RechteckProperties.Width = pBreite
											Me._LeftRight = prl
										End If


									End Try

								End If
							End If
						Else
							If pIsPoint Then
								If pIsMouseMove Then
									If glPreviewVertexesCount > 0 Then
										pUpdateDisplay = True
									End If
									pUpdateDisplay = True
								ElseIf AS_FunktionsManger.Draw_IsStatusFrei AndAlso Not AS_FunktionsManger.Draw_IsStatusMove AndAlso AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Text Then
									lCosA = Mathe.Cos(_Angle)
									lSinA = Mathe.Sin(_Angle)

									Dim pFirstPunkt As New AS_Point2d(0, 0)

									If AS_FunktionsManger.TextProperties.Status = Text_Status.PositionsPunkte Then
										Me.CreateEntity(pIsMouseMove, False, pFirstPunkt, New AS_Vector2d(lCosA, lSinA), New AS_Vector2d(-lSinA, lCosA), pUpdateControls, pSetPosition, pUpdateDisplay, pUpdateFunctionForm, False)
									Else
										AS_FunktionsManger.TextProperties.Status = Text_Status.PositionsPunkte
										pUpdateFunctionForm = True
										pUpdateControls = True
									End If
									Me._CurrKreuzCoord.Origin = pPointOnEbene3d

									Me.SetCurrPlan(True)

									pUpdateDisplay = True

									pSetPosition = True

									If Not AS_FunktionsManger.Draw_IsStatusFrei Then
										AS_FunktionsManger.Draw_IsStatusFrei = True
										pUpdateControls = True
									End If

									If AS_FunktionsManger.Draw_IsStatusMove Then
										AS_FunktionsManger.Draw_IsStatusMove = False
										pUpdateControls = True
									End If
								Else
									' Other point clicks move the cross origin to the point. Text
									' mode then becomes free and advances from Anleitung, while
									' other functions leave free mode.
									Me._CurrKreuzCoord.Origin = pPointOnEbene3d

									Me.SetCurrPlan(True)

									pUpdateDisplay = True

									pSetPosition = True

									If AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Text Then
										If Not AS_FunktionsManger.Draw_IsStatusFrei Then
											AS_FunktionsManger.Draw_IsStatusFrei = True
											pUpdateControls = True
										End If

										If AS_FunktionsManger.TextProperties.Status = Text_Status.Anleitung Then
											AS_FunktionsManger.TextProperties.Status = Text_Status.PositionsPunkte
											pUpdateFunctionForm = True
										End If
									Else
										If AS_FunktionsManger.Draw_IsStatusFrei Then
											AS_FunktionsManger.Draw_IsStatusFrei = False
											pUpdateControls = True
										End If
									End If

									If AS_FunktionsManger.Draw_IsStatusMove Then
										AS_FunktionsManger.Draw_IsStatusMove = False
										pUpdateControls = True
									End If
								End If
							Else
								pUpdateDisplay = True

								' Intersects the drawing direction through the origin with the
								' picked line, given as a point and direction in plane
								' coordinates. The result is written into lCurrVekX/Y.
								Dim pIntersection As Boolean = Mathe.KreuzungsPunkt2d(0, 0, lCosA, lSinA, linieP1_EbeneX, linieP1_EbeneY, pVectorOnEbene.X, pVectorOnEbene.Y, lCurrVekX, lCurrVekY)

								If pIntersection Then
									If AS_FunktionsManger.Draw_IsStatusMove Then
										If Not pIsMouseMove Then
											' In move status, a click moves the origin to the
											' intersection, converted to 3D as origin + x·VektorX
											' + y·VektorY. It then turns the drawing angle by 90,
											' for example 120 → 210 → -150.
											Me._CurrKreuzCoord.Origin = New AS_Point3d(Me._CurrKreuzCoord.Origin.X + lCurrVekX * Me._CurrKreuzCoord.VektorX.X + lCurrVekY * Me._CurrKreuzCoord.VektorY.X, Me._CurrKreuzCoord.Origin.Y + lCurrVekX * Me._CurrKreuzCoord.VektorX.Y + lCurrVekY * Me._CurrKreuzCoord.VektorY.Y, Me._CurrKreuzCoord.Origin.Z + lCurrVekX * Me._CurrKreuzCoord.VektorX.Z + lCurrVekY * Me._CurrKreuzCoord.VektorY.Z)

											_AngleCurr = _AngleCurr + 90

											If Math.Abs(_AngleCurr - 180) < AS_Static.MatheToleranz Then
												_AngleCurr = 180
											ElseIf _AngleCurr > 180 Then
												_AngleCurr = _AngleCurr - 360
											End If

											AS_FunktionsManger.Draw_IsStatusMove = False

											Me.SetCurrPlan(True)

											Me._ModelView.ZoomToFit(0.97, AS_Static.ScreenMargin3D, AS_Static.ScreenMarginOrtho, 1, Nothing)

											pUpdateControls = True
											pSetPosition = True

											pUpdateDisplay = True
										End If
									Else
										If pIslinie Then
											If AS_FunktionsManger.DrawType <> AS_FunktionsManger.AS_DrawType.Rechteck Then
												Dim pKreuzeSchnittpunkt As New AS_Point2d(lCurrVekX, lCurrVekY)

												Dim pDrawLengthZero As Boolean = False

												Dim pProduct As Double

												' This is the dot product of the intersection with
												' the direction. A value below tolerance means the
												' intersection lies at or behind the origin, for
												' example (-2,0)·(1,0) = -2, so a zero-length entity
												' is flagged.
												pProduct = Mathe.TransformBy(0, 0, lCurrVekX, lCurrVekY, lCosA, lSinA)
												If pProduct < AS_Static.IdentischToleranz Then
													pDrawLengthZero = True
												End If

												Dim pDrawToExistingPoint As Boolean = True

												' Create Entity!
												CreateEntity(pIsMouseMove, pDrawToExistingPoint, pKreuzeSchnittpunkt, New AS_Vector2d(lCosA, lSinA), pVectorOnEbene, pUpdateControls, pSetPosition, pUpdateDisplay, pUpdateFunctionForm, pDrawLengthZero)
											End If
										End If
									End If
								End If
							End If

							If pIsMouseMove Then
								If AS_FunktionsManger.Draw_IsStatusMove Then
									Dim pProjection As AS_Point2d

									' The marker normally sits at the current draw length along
									' the direction. Over a line it moves to the intersection
									' instead.
									pProjection = New AS_Point2d(Me._CurrDrawLength * lCosA, Me._CurrDrawLength * lSinA)

									If Not pIsPoint AndAlso pIslinie Then
										pProjection = New AS_Point2d(lCurrVekX, lCurrVekY)
									End If

									AS_DrawEngine.glPreviewScaledVertexesCount = 0

									' No marker is drawn over a point or when the marker would
									' coincide with the origin.
									If Not pIsPoint AndAlso Mathe.Distance(0, 0, pProjection.X, pProjection.Y) > AS_Static.IdentischToleranz Then
										Dim pProjPoint As AS_Point3d

										pProjPoint = TranformTo3D(pProjection)

										Me.glPreviewScaledVertex_Add(4, 120, 120, 120)

										Me.glPreviewScaledVertex_Add(10, pProjPoint.X, pProjPoint.Y, pProjPoint.Z)

										Dim pVekX As AS_Point2d

										Dim pVekY As AS_Point2d

										Dim pVektorX3D As AS_Point3d

										Dim pVektorY3D As AS_Point3d

										pVekX = New AS_Point2d(lCosA, lSinA)

										' Maps the 2D direction into 3D through the cross axes.
										' The perpendicular (-sin,cos) below is mapped the same
										' way.
										pVektorX3D = New AS_Point3d(pVekX.X * Me._CurrKreuzCoord.VektorX.X + pVekX.Y * Me._CurrKreuzCoord.VektorY.X, pVekX.X * Me._CurrKreuzCoord.VektorX.Y + pVekX.Y * Me._CurrKreuzCoord.VektorY.Y, pVekX.X * Me._CurrKreuzCoord.VektorX.Z + pVekX.Y * Me._CurrKreuzCoord.VektorY.Z)

										Me.glPreviewScaledVertex_Add(11, pVektorX3D.X, pVektorX3D.Y, pVektorX3D.Z)

										pVekY = New AS_Point2d(-lSinA, lCosA)

										pVektorY3D = New AS_Point3d(pVekY.X * Me._CurrKreuzCoord.VektorX.X + pVekY.Y * Me._CurrKreuzCoord.VektorY.X, pVekY.X * Me._CurrKreuzCoord.VektorX.Y + pVekY.Y * Me._CurrKreuzCoord.VektorY.Y, pVekY.X * Me._CurrKreuzCoord.VektorX.Z + pVekY.Y * Me._CurrKreuzCoord.VektorY.Z)

										Me.glPreviewScaledVertex_Add(12, pVektorY3D.X, pVektorY3D.Y, pVektorY3D.Z)

										Me.glPreviewScaledVertex_Add(13, 0.5, 1, 0)
									End If
								Else
									' Over a point or empty space outside move status, the entity
									' is previewed along the direction at the current draw length.
									' A length below tolerance is flagged as zero.
									If pIsPoint OrElse Not pIslinie Then
										Dim pDrawLengthZero As Boolean = False

										If Me._CurrDrawLength < AS_Static.IdentischToleranz Then
											pDrawLengthZero = True
										End If

										Dim pProjection As New AS_Point2d(Me._CurrDrawLength * lCosA, Me._CurrDrawLength * lSinA)

										Dim pNewEntry As Boolean = False

										' Create Entity!
										CreateEntity(pIsMouseMove, pNewEntry, pProjection, New AS_Vector2d(lCosA, lSinA), New AS_Vector2d(-lSinA, lCosA), pUpdateControls, pSetPosition, pUpdateDisplay, False, pDrawLengthZero)

									End If
								End If
							End If
						End If
				End Select
			End If
		End If

		' Hands both rebuilt buffers to the view, which also clears any previous preview when
		' nothing was added.
		Me._ModelView.UpdatePreview()
		Me._ModelView.UpdatePreviewScaled()

	End Sub

End Class
