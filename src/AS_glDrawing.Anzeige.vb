' Renders a CAD-style OpenGL view and does colour-based picking. OpenglDisplay redraws the full
' scene and saves the framebuffer to _DisplaySavePixels only when asked to. Otherwise it just
' blits that saved image back, and on both paths it draws the overlays (pick areas, cross, drawing
' cross) on top before swapping buffers. OpenglDisplayMouseClick renders candidate lines into a
' small viewport around the cursor, each in a colour that encodes its index, then reads the pixels
' back to find which lines and which face lie under the mouse. ModelSpace_glFeedback replays
' display lists in GL feedback mode and turns the window-space primitives into hit areas. The
' _Busy flag keeps these methods from overlapping, and each one resets the viewport to full screen
' before it returns.
Imports System.Drawing.Imaging
Imports Tao.OpenGl
Imports System.Runtime.InteropServices

Partial Public Class AS_glDrawing

    ''' <summary>
    ''' Paints the view. When pScreen_MustUpdate is True it re-renders everything, reads the result
    ''' into _DisplaySavePixels and sets the flag to False. When it is False it only redraws that
    ''' saved image. Both paths then draw the overlays and swap buffers on phDC.
    ''' </summary>
    Public Sub OpenglDisplay(ByVal phDC As Integer, ByRef pScreen_MustUpdate As Boolean)
        ' Re-entrancy guard: a call made while another render is in progress is simply dropped.
        If _Busy = True Then Exit Sub
        _Busy = True

        ' pixelReadOffset is how many columns are cut off so that the saved image width is a
        ' multiple of 4. pixelImageOfset scales the drawing cross further down.
        Dim pixelReadOffset As Integer = 1
        Dim pixelImageOfset As Double = 0.8
        If pScreen_MustUpdate = False Then
            ' Uses the same (width-1) Mod 4 mapping as the save step below, so the blit width
            ' matches the width that was read. Example: width 802 gives 801 Mod 4 = 1, so the
            ' offset is 2 and 800 columns are drawn.
            Select Case (_ScreenWidth - 1) Mod 4
                Case 0
                    pixelReadOffset = 1
                Case 1
                    pixelReadOffset = 2
                Case 2
                    pixelReadOffset = 3
                Case 3
                    pixelReadOffset = 0
            End Select

            ' The saved buffer was read at the screen size of the last full redraw, so this path
            ' assumes that size has not changed since then.
            Gl.glDrawPixels(_ScreenWidth - pixelReadOffset, _ScreenHeight, Gl.GL_RGB, Gl.GL_UNSIGNED_BYTE, _DisplaySavePixels)
        Else
            'ClearBuffer:
            Gl.glClear(Gl.GL_COLOR_BUFFER_BIT Or Gl.GL_DEPTH_BUFFER_BIT)
            Gl.glDisable(Gl.GL_DEPTH_TEST)
            Gl.glDisable(Gl.GL_LIGHTING)

            Gl.glMatrixMode(Gl.GL_PROJECTION)
            Gl.glLoadIdentity()
            ' Identity-like projection over clip space, so the quad below covers the whole
            ' viewport as a background.
            Gl.glOrtho(-1.0, 1.0, -1.0, 1.0, 1, -1.0)
            Gl.glBegin(Gl.GL_QUADS)
            Gl.glColor3f(1.0F, 1.0F, 1.0F)
            Gl.glVertex2f(-1, -1)
            Gl.glVertex2f(1, -1)

            'gradient
            Dim gradientCorrig As Double = 1
            ' px2 is the horizontal (X/Y) length of the camera's Z axis vector. A small value
            ' means the view looks almost straight up or down.
            Dim px2 As Double = Distance(0, 0, _glCamera.TargetKoord.VektorZ.X, _glCamera.TargetKoord.VektorZ.Y)
            If px2 < 0.6 Then
                ' Maps px2 from the range 0 to 0.6 onto a gradient strength from 0.2 to 1.
                ' Example: px2 = 0.3 gives 0.2 + 0.5*0.8 = 0.6.
                gradientCorrig = 0.2 + px2 / (0.6) * 0.8
            End If
            ' The top edge blends from white toward (0.57, 0.65, 0.68) by gradientCorrig, and the
            ' bottom vertices stay white. Example: strength 0.6 gives red = 1 - 0.43*0.6 = 0.742.
            Gl.glColor3f(1 - (1 - 0.57) * gradientCorrig, 1 - (1 - 0.65) * gradientCorrig, 1 - (1 - 0.68) * gradientCorrig)

            Gl.glVertex2f(1, 1)
            Gl.glVertex2f(-1, 1)

            Gl.glEnd()
            Gl.glEnable(Gl.GL_DEPTH_TEST)
            Gl.glEnable(Gl.GL_LIGHTING)

            Dim timer As System.Diagnostics.Stopwatch = System.Diagnostics.Stopwatch.StartNew
            Gl.glMatrixMode(Gl.GL_PROJECTION)
            Gl.glLoadIdentity()

            ' The projection is rebuilt here because the background quad replaced it with a
            ' clip-space ortho.
            If _DrawEngine.IsOrtho Then
                Gl.glOrtho(-_glCamera.OrtoHeight * _AspectRatio, _glCamera.OrtoHeight * _AspectRatio, -_glCamera.OrtoHeight, _glCamera.OrtoHeight, 0.0, 1000.0)
            Else
                Gl.gluPerspective(_FieldOfView, _AspectRatio, _NearPlane, _FarPlane)
            End If
            Gl.glMatrixMode(Gl.GL_MODELVIEW)
            Gl.glLoadIdentity()
            Gl.glPushMatrix()

            ' Model coordinates (X, Y, Z) become GL coordinates (X, Z, -Y), so the model's Z axis
            ' points up on screen. When eye and target nearly coincide in X/Y, the view runs along
            ' that up axis, so the fixed up vector (0,1,0) would be degenerate and the camera's
            ' own Y vector is used instead.
            If Distance(_glCamera.EyePoint.X, _glCamera.EyePoint.Y, _glCamera.TargetPoint.X, _glCamera.TargetPoint.Y) < AS_Static.IdentischToleranz Then
                Gl.gluLookAt(_glCamera.EyePoint.X, _glCamera.EyePoint.Z, -_glCamera.EyePoint.Y, _
                             _glCamera.TargetPoint.X, _glCamera.TargetPoint.Z, -_glCamera.TargetPoint.Y, _
                             _glCamera.TargetKoord.VektorY.X, _glCamera.TargetKoord.VektorY.Z, -_glCamera.TargetKoord.VektorY.Y)
            Else
                Gl.gluLookAt(_glCamera.EyePoint.X, _glCamera.EyePoint.Z, -_glCamera.EyePoint.Y, _
                             _glCamera.TargetPoint.X, _glCamera.TargetPoint.Z, -_glCamera.TargetPoint.Y, _
                             0, 1, 0)
            End If

            Gl.glDisable(Gl.GL_LIGHTING)
            ' LEQUAL lets the line lists draw over pixels already at the same depth. It is
            ' switched back to LESS before the trace and the back lines.
            Gl.glDepthFunc(Gl.GL_LEQUAL)
            ' Draws the world line lists, which are numbered consecutively starting at
            ' WORLD_LIST_LINES_START.
            For i = 0 To _WORLD_LIST_LINES_count - 1
                Gl.glCallList(WORLD_LIST_LINES_START + i)
            Next
            Gl.glCallList(1000015) 'neutrale Linien -> nur FS
            Gl.glDepthFunc(Gl.GL_LESS)
            Gl.glCallList(1000011) 'Spur -> nur FS
            Gl.glCallList(1000004) 'Linien hinten, durchscheinend
            Gl.glEnable(Gl.GL_LIGHTING)
            'surfaces:
            Gl.glEnable(Gl.GL_BLEND)
            Gl.glCallList(1000000)
            Gl.glDisable(Gl.GL_BLEND)

            Gl.glCallList(1000001)

            Gl.glPopMatrix()

            Gl.glCallList(1000010) 'kreuz gesamt
            Gl.glEnable(Gl.GL_DEPTH_TEST)
            Gl.glEnable(Gl.GL_LIGHTING)

            Gl.glPopMatrix()

            ' Second pass: a small axis indicator in a 90x90 viewport near the lower-left corner,
            ' with its own 20-degree perspective and square aspect.
            Gl.glMatrixMode(Gl.GL_PROJECTION)
            Gl.glLoadIdentity()
            Gl.gluPerspective(20, 1, 0.5, _FarPlane)
            Gl.glMatrixMode(Gl.GL_MODELVIEW)
            Gl.glLoadIdentity()

            Gl.glViewport(-10, -10, 90, 90)
            Gl.glPushMatrix()

            Dim ch As AS_Point3d
            ' The indicator camera looks from a point on the eye direction toward the origin, so
            ' the indicator turns with the main view but always stays the same size.
            ch = _glCamera.GetEyePointArrow(1.6)
            Gl.gluLookAt(ch.X, ch.Z, -ch.Y, _
                             0, 0, 0, _
                             0, 1, 0)

            Gl.glCallList(1000002)
            Gl.glPopMatrix()

            ' Restores the full-screen viewport that later overlay drawing and reads depend on.
            Gl.glViewport(0, 0, _ScreenWidth, _ScreenHeight)

            'Save Display
            Gl.glFinish()

            timer.Stop()
            Dim ts As TimeSpan = timer.Elapsed
            Dim t As Double = ts.TotalMilliseconds
            ' Marks the scene as rendered, so the next call can take the cheap blit path until the
            ' caller sets the flag again.
            pScreen_MustUpdate = False

            ' Picks i1 as the largest multiple of 4 not above the width, so each RGB row (3*i1
            ' bytes) is a multiple of 4 and needs no padding. Example: width 802 gives i1 = 800
            ' and pixelReadOffset = 2.
            Dim i1 As Integer = _ScreenWidth - 1 'Bilder werden immer um einen Punkt zu niedrig gespeichert
            Dim i2 As Integer = _ScreenHeight
            Dim wFaktor As Integer = i1 Mod 4
            Select Case wFaktor
                Case 0
                    i1 = _ScreenWidth - 1
                    pixelReadOffset = 1
                Case 1
                    i1 = _ScreenWidth - 2
                    pixelReadOffset = 2
                Case 2
                    i1 = _ScreenWidth - 3
                    pixelReadOffset = 3
                Case 3
                    i1 = _ScreenWidth - 0
                    pixelReadOffset = 0
            End Select
            ' The buffer is sized for the full width plus padding, which is more than the i1-wide
            ' read needs.
            ReDim _DisplaySavePixels(((_ScreenWidth * 3) + wFaktor) * _ScreenHeight)
            Gl.glPixelStorei(Gl.GL_UNPACK_ALIGNMENT, 4)
            Gl.glPixelStorei(Gl.GL_UNPACK_SKIP_ROWS, 0)
            Gl.glPixelStorei(Gl.GL_UNPACK_SKIP_PIXELS, 0)
            Gl.glPixelStorei(Gl.GL_UNPACK_ROW_LENGTH, 0)
            Gl.glReadPixels(0, 0, i1, i2, Gl.GL_RGB, Gl.GL_UNSIGNED_BYTE, _DisplaySavePixels)
        End If

        ' Both paths meet here. The scene projection and camera are set up again so the overlays
        ' line up with the saved image.
        Gl.glMatrixMode(Gl.GL_PROJECTION)
        Gl.glLoadIdentity()
        If _DrawEngine.IsOrtho Then
            Gl.glOrtho(-_glCamera.OrtoHeight * _AspectRatio, _glCamera.OrtoHeight * _AspectRatio, _
                       -_glCamera.OrtoHeight, _glCamera.OrtoHeight, 0.0, 1000.0)
        Else
            Gl.gluPerspective(_FieldOfView, _AspectRatio, _NearPlane, _FarPlane)
        End If
        Gl.glMatrixMode(Gl.GL_MODELVIEW)
        Gl.glLoadIdentity()
        Gl.glPushMatrix()

        If Distance(_glCamera.EyePoint.X, _glCamera.EyePoint.Y, _glCamera.TargetPoint.X, _glCamera.TargetPoint.Y) < AS_Static.IdentischToleranz Then
            Gl.gluLookAt(_glCamera.EyePoint.X, _glCamera.EyePoint.Z, -_glCamera.EyePoint.Y, _
                         _glCamera.TargetPoint.X, _glCamera.TargetPoint.Z, -_glCamera.TargetPoint.Y, _
                         _glCamera.TargetKoord.VektorY.X, _glCamera.TargetKoord.VektorY.Z, -_glCamera.TargetKoord.VektorY.Y)
        Else
            Gl.gluLookAt(_glCamera.EyePoint.X, _glCamera.EyePoint.Z, -_glCamera.EyePoint.Y, _
                         _glCamera.TargetPoint.X, _glCamera.TargetPoint.Z, -_glCamera.TargetPoint.Y, _
                         0, 1, 0)
        End If

        ' Overlays are drawn with depth test off, so they always appear on top of the scene image.
        Gl.glDisable(Gl.GL_LIGHTING)
        Gl.glDisable(Gl.GL_DEPTH_TEST)

        Gl.glCallList(1000016) 'Pick Area -> über alle, immer
        ' Per the list comments, each overlay group is followed by list 1000006 to clear the
        ' stencil buffer before the next group.
        Gl.glCallList(1000006) 'clear stencil buffer

        Gl.glCallList(1000017) 'pick areas - nur wenn Pickings gelistet sind
        Gl.glCallList(1000006) 'Clear Stencil buffer
        Gl.glCallList(1000008) 'neutrale Elemente -> über alle
        Gl.glCallList(1000006) 'Clear Stencil buffer

        Gl.glCallList(1000010) 'kreuz gesamt


        Gl.glPushMatrix()
        ' Scales the drawing cross so that it keeps about the same pixel size regardless of zoom
        ' and window height.
        If _DrawEngine IsNot Nothing AndAlso _ScreenHeight > 1 Then

            If _DrawEngine.IsOrtho Then
                Gl.glTranslatef(_DrawEngine.CurrKreuzCoord.Origin.X, _DrawEngine.CurrKreuzCoord.Origin.Z, -_DrawEngine.CurrKreuzCoord.Origin.Y)
                ' In orthographic view this simplifies to OrtoHeight*480/height. Example:
                ' OrtoHeight 10 at height 480 gives scale 10.
                Dim scale As Double = pixelImageOfset * (_glCamera.OrtoHeight / 0.8) * (480 / _ScreenHeight)
                Gl.glScalef(scale, scale, scale)

            ElseIf _glCamera.EyeDistance > AS_Static.IdentischToleranz Then
                Gl.glTranslatef(_DrawEngine.CurrKreuzCoord.Origin.X, _DrawEngine.CurrKreuzCoord.Origin.Z, -_DrawEngine.CurrKreuzCoord.Origin.Y)
                Dim dd As Double = _glCamera.GetDistance(_DrawEngine.CurrKreuzCoord.Origin)
                ' In perspective view the scale grows with the distance to the cross origin.
                ' Example: distance 50 at height 800 gives 0.8*50/5*1 = 8.
                Dim scale As Double = pixelImageOfset * (dd / 5 * (800 / _ScreenHeight))
                Gl.glScalef(scale, scale, scale)
            End If
        End If

        ' The hit and position areas are cleared right after the drawing cross is drawn and are
        ' only rebuilt when scaled selection entities exist.
        Gl.glCallList(1000007) 'Zeichenkreuz rot
        _HitAreas.Clear()                               'HitAreas löschen (für Zeichenkreuz)
        _PositionAreas.Clear()

        If _FunktionScaledSelectEntities.Count > 0 Then
            ZeichenkreuzFeedback()
        End If
        Gl.glPopMatrix()

        Gl.glPopMatrix()

        Gl.glFinish()
        ' The handle is passed as an Integer and wrapped in an IntPtr for the swap.
        Gl.SwapBuffers(New IntPtr(phDC))
        _Busy = False

    End Sub

    ''' <summary>
    ''' Clears the drawing-cross hit areas and returns early when there is no engine, the eye
    ''' distance is within tolerance, or the screen is under 2 pixels high.
    ''' </summary>
    Public Sub Zeichenkreuz_Feedback()
        _HitAreas.Clear()                               'HitAreas löschen (für Zeichenkreuz)
        _PositionAreas.Clear()

        If _DrawEngine Is Nothing OrElse _
            _glCamera.EyeDistance <= AS_Static.IdentischToleranz OrElse
            _ScreenHeight < 2 Then Exit Sub
        Dim distanz As Double = _glCamera.GetDistance(_DrawEngine.CurrKreuzCoord.Origin)
        ' eps uses the same rule of distance/5 times 800/height that scales the cross in
        ' perspective view, without the 0.8 factor.
        Dim eps As Double = distanz / 5 * (800 / _ScreenHeight)

    End Sub

    ''' <summary>
    ''' Colour picking. Each candidate line is drawn in a unique colour into a 2*pRadius viewport
    ''' centred on the mouse, then the pixels are read back. pFeedbackHitLines is replaced by the
    ''' lines that were actually hit, and the face start and element ID are filled in when a face
    ''' dominates the centre.
    ''' </summary>
    Public Sub OpenglDisplayMouseClick(ByVal pMouseX As Double, ByVal pMouseY As Double, ByVal pRadius As Double, _
                                       ByRef pFeedbackHitLines As ArrayList, ByRef pFaceStartIndex As Integer, _
                                       ByRef pFaceElementID As Integer)
        'Screenpixel entsprechend einfärben und wieder zurücklesen

        pFaceStartIndex = -1
        ' The outputs are set to -1 before the busy check, so a skipped call reports no face.
        pFaceElementID = -1

        If _Busy = True Then Exit Sub
        _Busy = True

        Dim timer As System.Diagnostics.Stopwatch = System.Diagnostics.Stopwatch.StartNew
        Gl.glClear(Gl.GL_COLOR_BUFFER_BIT Or Gl.GL_DEPTH_BUFFER_BIT)  'sichtbar beim Test

        Dim pixels() As Byte

        ' Converting pRadius to an Integer rounds it. The pick viewport is a square of 2*pRadius
        ' pixels at the window origin.
        Dim vph As Integer = pRadius * 2
        Dim vpw As Integer = pRadius * 2
        Gl.glViewport(0, 0, vph, vpw)

        Gl.glMatrixMode(Gl.GL_PROJECTION)
        Gl.glLoadIdentity()

        ' nearplanec is the near-plane half-height used to turn pixel offsets from the screen
        ' centre into frustum coordinates.
        Dim nearplanec As Double = _NearPlane * Tan(_FieldOfView / 2)

        Dim bottom As Double
        Dim top As Double
        Dim left As Double

        Dim aaf As Double

        If _DrawEngine.IsOrtho Then
            ' Turns the mouse pixel into world units relative to the screen centre, using
            ' OrtoHeight per half screen height. Width is measured as height*aspect, so the
            ' horizontal centre is the screen's midpoint.
            bottom = (pMouseY - _ScreenHeight / 2) / (_ScreenHeight / 2) * _glCamera.OrtoHeight
            left = (pMouseX - _ScreenHeight * _AspectRatio / 2) / (_ScreenHeight / 2) * _glCamera.OrtoHeight
            ' aaf is pRadius pixels expressed in world units, so the ortho window around the
            ' cursor matches the pick viewport.
            aaf = _glCamera.OrtoHeight * (vph / _ScreenHeight)
            Gl.glOrtho(left - aaf, left + aaf, bottom - aaf, bottom + aaf, 0.0, 1000.0)
        Else
            aaf = pRadius / (_ScreenHeight / 2) * nearplanec
            ' pMouseY is used without flipping here, so it is expected to be measured from the
            ' bottom as GL does. Example: height 800 and Y 600 give top = 0.5*nearplanec.
            top = (pMouseY - _ScreenHeight / 2) / (_ScreenHeight / 2) * nearplanec
            left = (pMouseX - _ScreenHeight * _AspectRatio / 2) / (_ScreenHeight / 2) * nearplanec
            ' A narrow frustum around the cursor fills the small viewport with only what lies
            ' under the mouse.
            Gl.glFrustum(left - aaf, left + aaf, top - aaf, top + aaf, _NearPlane, _FarPlane)
        End If

        Gl.glMatrixMode(Gl.GL_MODELVIEW)
        Gl.glLoadIdentity()
        Gl.glPushMatrix()


        If Distance(_glCamera.EyePoint.X, _glCamera.EyePoint.Y, _glCamera.TargetPoint.X, _glCamera.TargetPoint.Y) < AS_Static.IdentischToleranz Then
            Gl.gluLookAt(_glCamera.EyePoint.X, _glCamera.EyePoint.Z, -_glCamera.EyePoint.Y, _
                         _glCamera.TargetPoint.X, _glCamera.TargetPoint.Z, -_glCamera.TargetPoint.Y, _
                         _glCamera.TargetKoord.VektorY.X, _glCamera.TargetKoord.VektorY.Z, -_glCamera.TargetKoord.VektorY.Y)
        Else
            Gl.gluLookAt(_glCamera.EyePoint.X, _glCamera.EyePoint.Z, -_glCamera.EyePoint.Y, _
                         _glCamera.TargetPoint.X, _glCamera.TargetPoint.Z, -_glCamera.TargetPoint.Y, _
                         0, 1, 0)
        End If

        Gl.glDisable(Gl.GL_LIGHTING)
        Gl.glDisable(Gl.GL_BLEND)
        Gl.glEnable(Gl.GL_DEPTH_TEST)

        ' List 1000014 draws the polygon entries in their pick colours, which take IDs 1 through
        ' _FeedbackPolygonColorIndexes.Count.
        If _FeedbackPolygonColorIndexes.Count > 0 Then
            Gl.glCallList(1000014) 'inverse change filtered, shown entities
        End If

        Dim hitindex As Integer = 0
        Dim green As Integer = 0
        Dim blue As Integer = 0
        ' Line pick IDs start after the polygon IDs, so the two ranges never overlap.
        Dim offset As Integer = _FeedbackPolygonColorIndexes.Count
        Dim glDrawLineIndex As Integer = 0
        Dim glToken As Integer = 0
        Dim zaehler1 As Integer = 0
        Dim zaehler2 As Integer = 0
        For k = 0 To pFeedbackHitLines.Count - 1
            glDrawLineIndex = CInt(pFeedbackHitLines(k))
            glToken = _FeedbackLines(glDrawLineIndex).Token
            hitindex = offset + k + 1
            ' Splits the 1-based ID into base-255 digits: zaehler1 = ID div 65025, then green and
            ' blue from the remainder. Example: ID 300 gives zaehler1 0, green 1, blue 45.
            zaehler1 = CInt(Fix(hitindex / (255 * 255)))
            zaehler2 = CInt(hitindex - zaehler1 * (255 * 255))
            green = CInt(Fix(zaehler2 / 255))
            blue = CInt(zaehler2 - green * 255)
            ' The low digit goes into the red channel, which matches the decode obj = b*65025 +
            ' g*255 + r after the read-back.
            Gl.glColor3f(blue / 255, green / 255, zaehler1 / 255)
            'Draw Entity pick index
            AS_DrawEngine.glDrawLines(glToken).Draw()
        Next

        Gl.glEnable(Gl.GL_LIGHTING)
        Gl.glPopMatrix()
        Gl.glFinish()

        Dim w1 As Integer = vpw
        Dim h1 As Integer = vph
        ' With 3 bytes per pixel and GL's default 4-byte row alignment for reads, each row is
        ' padded by w Mod 4 bytes. Example: w = 10 gives a 30-byte row padded to 32, which is 2
        ' extra.
        Dim wFaktor As Integer = w1 Mod 4
        ReDim pixels(((vpw * 3) + wFaktor) * vph)        'der Speicherbedarf ist höher als angefordert -> also immer auf den nächsten 4-Byte Grenze
        Gl.glPixelStorei(Gl.GL_UNPACK_ALIGNMENT, 4)
        Gl.glPixelStorei(Gl.GL_UNPACK_SKIP_ROWS, 0)
        Gl.glPixelStorei(Gl.GL_UNPACK_SKIP_PIXELS, 0)
        Gl.glPixelStorei(Gl.GL_UNPACK_ROW_LENGTH, 0)

        Gl.glReadPixels(0, 0, w1, h1, Gl.GL_RGB, Gl.GL_UNSIGNED_BYTE, pixels)

        Gl.glViewport(0, 0, _ScreenWidth, _ScreenHeight)

        Dim PointIndex As Integer = -1
        Dim r1 As Integer = 0
        Dim g1 As Integer = 0
        Dim b1 As Integer = 0
        Dim obj As Integer
        Dim MaxPixel As Integer = 0
        Dim MaxPixelIndex As Integer = -1
        ' cmX and cmY are the 1-based centre of the pick square, used to measure how far each
        ' pixel is from the cursor.
        Dim cmX As Double = (w1 + 1) / 2
        Dim cmY As Double = (h1 + 1) / 2
        Dim dd As Double = 0
        Dim genauigkeit As Double = 4 'nur 4 Pixel variieren
        ' pixelBelastung counts pixels per pick ID minus one. Entries 0 to polygon count-1 are
        ' faces, and the entries after them are lines.
        Dim pixelBelastung(_FeedbackPolygonColorIndexes.Count + pFeedbackHitLines.Count) As Integer
        For i = 0 To h1 - 1
            For k = 0 To w1 - 1
                PointIndex = PointIndex + 1
                r1 = CInt(pixels(PointIndex))
                PointIndex = PointIndex + 1
                g1 = CInt(pixels(PointIndex))
                PointIndex = PointIndex + 1
                b1 = CInt(pixels(PointIndex))
                ' Only pixels within about pRadius+3 of the centre count, which trims the corners
                ' of the square viewport.
                dd = Distance(cmX, cmY, i + 1, k + 1)
                If dd < pRadius + 3 + AS_Static.IdentischToleranz Then
                    ' obj = 0 is the cleared black background, so it never counts as a hit.
                    obj = CInt(b1 * 255 * 255) + CInt(g1 * 255) + CInt(r1)
                    If obj > 0 Then
                        ' Line IDs are counted anywhere inside the circle. Polygon IDs are counted
                        ' only within 4 pixels of the centre.
                        If obj - 1 > _FeedbackPolygonColorIndexes.Count - 1 Then    'Polylineteile: obligatorisch größter erkannter ID wählen
                            pixelBelastung(obj - 1) += 1
                        ElseIf dd < genauigkeit + AS_Static.IdentischToleranz Then
                            'rundes Item -> nur das erste finden
                            pixelBelastung(obj - 1) += 1

                            ' The best face is the polygon ID with the most pixels near the
                            ' centre; ties keep the one found first.
                            If pixelBelastung(obj - 1) > MaxPixel Then
                                MaxPixel = pixelBelastung(obj - 1)
                                MaxPixelIndex = CInt(obj - 1)
                            End If
                        End If
                    End If
                End If
            Next
            ' Skips the row padding so PointIndex lands on the next row's first pixel.
            PointIndex = PointIndex + wFaktor
        Next

        'glTokens sammeln, deren Häufigkeit <> 0
        Dim tokens As New ArrayList
        ' Collects, in their original order, the candidate lines that showed at least one pixel.
        ' The result replaces the caller's list at the end.
        For i = 0 To _FeedbackPolygonColorIndexes.Count + pFeedbackHitLines.Count - 1
            If pixelBelastung(i) > 0 Then
                If i > _FeedbackPolygonColorIndexes.Count - 1 Then 'polylineteil
                    Dim linei As Integer = CInt(pFeedbackHitLines(i - _FeedbackPolygonColorIndexes.Count))
                    tokens.Add(linei)
                End If
            End If
        Next

        If MaxPixel > 0 AndAlso MaxPixelIndex > -1 Then 'kanten haben vorrang vor Flächen -> MaxPixelIndex wird von Fläche überschrieben
            ' Requires more than 2 central pixels before a face is accepted, so a sliver does not
            ' select it.
            If pixelBelastung(MaxPixelIndex) > 2 Then 'Umrandungslinien oft doppelt oder Polylinie aus Linien: mindest Color-Pixel-Anzahl >2
                Dim ColorIndex = CInt(_FeedbackPolygonColorIndexes(MaxPixelIndex))

                ' Entries marked Kenn 11 are treated as face edges. pFaceStartIndex is set to the
                ' hit entry even when no head is found.
                If AS_DrawEngine.glDrawPolyLines(ColorIndex).Kenn = 11 Then  'Fläche
                    Dim kanteColorIndex As Integer = ColorIndex
                    pFaceStartIndex = ColorIndex
                    ' Walks backwards through the edge chain: each step searches lower indices for
                    ' an entry whose NextIndex points at the current one. The glDrawPolyLinesCount
                    ' bound stops the walk when no predecessor exists.
                    For i As Integer = 0 To AS_DrawEngine.glDrawPolyLinesCount - 1 'Flächen-Kopf im Ring suchen
                        Dim kanteColorIndexBefore As Integer = kanteColorIndex - 1
                        'Vorgänger suchen, der seinen Nachfolger gefunden hat
                        Do While kanteColorIndexBefore >= 0
                            If AS_DrawEngine.glDrawPolyLines(kanteColorIndexBefore).NextIndex = kanteColorIndex Then
                                kanteColorIndex = kanteColorIndexBefore
                                Exit Do
                            End If
                            kanteColorIndexBefore = kanteColorIndexBefore - 1
                        Loop
                        ' An entry with Kenn 10 is the chain head, and its X value holds the
                        ' element ID. If no head is reached, pFaceElementID stays -1.
                        If AS_DrawEngine.glDrawPolyLines(kanteColorIndex).Kenn = 10 Then
                            pFaceElementID = CInt(AS_DrawEngine.glDrawPolyLines(kanteColorIndex).X)  'neues ID merken
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        ' Because the parameter is ByRef, the caller's list now holds only the lines that were
        ' hit.
        pFeedbackHitLines = tokens

        timer.Stop()
        Dim ts As TimeSpan = timer.Elapsed
        Dim t As Double = ts.TotalMilliseconds
        _Busy = False

    End Sub

    ''' <summary>
    ''' Same pick frustum setup as the perspective branch above, but it draws one fixed dark-red
    ''' test line and reads the pixels back without matching them to entities.
    ''' </summary>
    Public Sub OpenglDisplayMouseClick(ByVal phDC As Integer, ByVal pMouseX As Double, ByVal pMouseY As Double, ByVal pRadius As Double)
        'Screenpixel entsprechend einfärben und wieder zurücklesen

        If _Busy = True Then Exit Sub
        _Busy = True

        Gl.glClear(Gl.GL_COLOR_BUFFER_BIT Or Gl.GL_DEPTH_BUFFER_BIT)  'sichtbar beim Test

        Dim pixels() As Byte

        Dim vph As Integer = pRadius * 2
        Dim vpw As Integer = pRadius * 2
        Gl.glViewport(0, 0, vph, vpw)

        Gl.glMatrixMode(Gl.GL_PROJECTION)
        Gl.glLoadIdentity()

        Dim nearplanec As Double = _NearPlane * Tan(_FieldOfView / 2)

        ' Flips window Y (measured from the top) into GL Y (measured from the bottom) before
        ' building the frustum.
        pMouseY = _ScreenHeight - pMouseY
        Dim bahi As Double = pRadius / (_ScreenHeight / 2) * nearplanec
        Dim top As Double = (pMouseY - _ScreenHeight / 2) / (_ScreenHeight / 2) * nearplanec
        Dim left As Double = (pMouseX - _ScreenHeight * _AspectRatio / 2) / (_ScreenHeight / 2) * nearplanec
        Gl.glFrustum(left - bahi, left + bahi, top - bahi, top + bahi, _NearPlane, _FarPlane)

        Gl.glMatrixMode(Gl.GL_MODELVIEW)
        Gl.glLoadIdentity()
        Gl.glPushMatrix()

        If Distance(_glCamera.EyePoint.X, _glCamera.EyePoint.Y, _glCamera.TargetPoint.X, _glCamera.TargetPoint.Y) < AS_Static.IdentischToleranz Then
            Gl.gluLookAt(_glCamera.EyePoint.X, _glCamera.EyePoint.Z, -_glCamera.EyePoint.Y, _
                         _glCamera.TargetPoint.X, _glCamera.TargetPoint.Z, -_glCamera.TargetPoint.Y, _
                         _glCamera.TargetKoord.VektorY.X, _glCamera.TargetKoord.VektorY.Z, -_glCamera.TargetKoord.VektorY.Y)
        Else
            Gl.gluLookAt(_glCamera.EyePoint.X, _glCamera.EyePoint.Z, -_glCamera.EyePoint.Y, _
                         _glCamera.TargetPoint.X, _glCamera.TargetPoint.Z, -_glCamera.TargetPoint.Y, _
                         0, 1, 0)
        End If

        Gl.glDisable(Gl.GL_LIGHTING)

        ' Red 50/255 corresponds to pick ID 50 under the colour encoding above.
        Gl.glColor3f(50 / 255, 0 / 255, 0 / 255)
        Gl.glBegin(Gl.GL_LINES)
        Gl.glVertex3f(-1, 0, 0)
        Gl.glVertex3f(1, 0, 0)
        Gl.glEnd()

        Gl.glEnable(Gl.GL_LIGHTING)
        Gl.glPopMatrix()
        Gl.glFinish()

        Dim w1 As Integer = vpw
        Dim h1 As Integer = vph
        Dim wFaktor As Integer = w1 Mod 4
        ReDim pixels(((vpw * 3) + wFaktor) * vph)        'der Speicherbedarf ist höher als angefordert -> also immer auf den nächsten 4-Byte Grenze
        Gl.glPixelStorei(Gl.GL_UNPACK_ALIGNMENT, 4)
        Gl.glPixelStorei(Gl.GL_UNPACK_SKIP_ROWS, 0)
        Gl.glPixelStorei(Gl.GL_UNPACK_SKIP_PIXELS, 0)
        Gl.glPixelStorei(Gl.GL_UNPACK_ROW_LENGTH, 0)
        Gl.glReadPixels(0, 0, w1, h1, Gl.GL_RGB, Gl.GL_UNSIGNED_BYTE, pixels)

        Gl.glViewport(0, 0, _ScreenWidth, _ScreenHeight)

        Dim PointIndex As Integer = -1
        Dim r1 As Integer = 0
        Dim g1 As Integer = 0
        Dim b1 As Integer = 0
        For i = 0 To h1 - 1
            For k = 0 To w1 - 1
                PointIndex = PointIndex + 1
                r1 = CInt(pixels(PointIndex))
                PointIndex = PointIndex + 1
                g1 = CInt(pixels(PointIndex))
                PointIndex = PointIndex + 1
                b1 = CInt(pixels(PointIndex))
            Next
            ' Same row-padding skip as above, because the width is again 2*pRadius.
            PointIndex = PointIndex + wFaktor
        Next

        _Busy = False

    End Sub
    ''' <summary>
    ''' Replays lists 1000000 and 1000003 in feedback mode and rebuilds _ModelHitAreas from the
    ''' window-space points, lines and polygons that GL reports.
    ''' </summary>
    Private Sub ModelSpace_glFeedback()

        'returns a rectangle of HitAreas. Hittest the one found closest.

        Dim currentStride As Integer = 10000000
        ' Allocates room for ten million floats, because feedback data that does not fit the
        ' buffer is lost.
        Dim outBuffer(currentStride) As Single
        Gl.glFeedbackBuffer(currentStride, Gl.GL_3D, outBuffer)

        Dim renderMode As Integer = Gl.glRenderMode(Gl.GL_FEEDBACK)

        Gl.glCallList(1000000)
        Gl.glCallList(1000003)

        ' Switching back to render mode returns the number of floats written to outBuffer, which
        ' bounds the parse loop.
        renderMode = Gl.glRenderMode(Gl.GL_RENDER)
        Dim iG3d As AS_Point3d = Nothing
        Dim iVertex2d As AS_Point3d = Nothing
        Dim tokenPassThrough As Single = 0
        Dim passThroughTypeCode As Integer = 0
        Dim x As Double = 0
        Dim y As Double = 0
        Dim z As Double = 0
        Dim x1 As Double = 0
        Dim y1 As Double = 0
        Dim z1 As Double = 0
        Dim PolylineCount As Integer = 0
        Dim hitPoint As AS_HitPoint
        Dim hitLine As AS_HitLine
        Dim hitPolyline As AS_Polyline
        Dim mitPoly As AS_HitArea

        _ModelHitAreas.Clear()

        ' Parses the token stream by hand. Each case advances i past its own payload, so the loop
        ' must consume exactly the values each token carries.
        For i = 0 To renderMode
            Select Case outBuffer(i)
                Case Gl.GL_PASS_THROUGH_TOKEN
                    i += 1
                    ' The pass-through value is an index into _Entities. It becomes the token that
                    ' labels the primitives that follow it, until the next pass-through marker.
                    passThroughTypeCode = CInt(outBuffer(i))
                    tokenPassThrough = 0
                    If passThroughTypeCode > -1 And passThroughTypeCode < _Entities.Count Then
                        'glLine, glTriangle, glQuad
                        Select Case True
                            Case TypeOf (_Entities(passThroughTypeCode)) Is AS_GlLine
                                Dim glLine2 As AS_GlLine = CType(_Entities(passThroughTypeCode), AS_GlLine)
                                tokenPassThrough = glLine2.PassThrough.Token
                            Case TypeOf (_Entities(passThroughTypeCode)) Is AS_GlTriangle
                                Dim glTriangle As AS_GlTriangle = CType(_Entities(passThroughTypeCode), AS_GlTriangle)
                                tokenPassThrough = glTriangle.PassThrough.Token
                            Case TypeOf (_Entities(passThroughTypeCode)) Is AS_GlQuad
                                Dim glQuad As AS_GlQuad = CType(_Entities(passThroughTypeCode), AS_GlQuad)
                                tokenPassThrough = glQuad.PassThrough.Token
                        End Select
                    End If
                ' With GL_3D each vertex is three floats (window x, y, depth). Points keep all
                ' three.
                Case Gl.GL_POINT_TOKEN
                    i += 1
                    x = outBuffer(i)
                    i += 1
                    y = outBuffer(i)
                    i += 1
                    z = outBuffer(i)
                    hitPoint = New AS_HitPoint(New AS_Point3d(x, y, z), CInt(tokenPassThrough))
                    _ModelHitAreas.Add(hitPoint)
                Case Gl.GL_LINE_TOKEN
                    i += 1
                    x = outBuffer(i)
                    i += 1
                    y = outBuffer(i)
                    i += 1
                    z = outBuffer(i)
                    i += 1
                    x1 = outBuffer(i)
                    i += 1
                    y1 = outBuffer(i)
                    i += 1
                    z1 = outBuffer(i)
                    ' Lines and line resets both become 2D hit lines, and the depth values are
                    ' read only to advance past them.
                    hitLine = New AS_HitLine(New AS_Point2d(x, y), New AS_Point2d(x1, y1), CInt(tokenPassThrough))
                    _ModelHitAreas.Add(hitLine)
                Case Gl.GL_LINE_RESET_TOKEN
                    i += 1
                    x = outBuffer(i)
                    i += 1
                    y = outBuffer(i)
                    i += 1
                    z = outBuffer(i)
                    i += 1
                    x1 = outBuffer(i)
                    i += 1
                    y1 = outBuffer(i)
                    i += 1
                    z1 = outBuffer(i)
                    hitLine = New AS_HitLine(New AS_Point2d(x, y), New AS_Point2d(x1, y1), CInt(tokenPassThrough))
                    _ModelHitAreas.Add(hitLine)
                ' A polygon token is followed by its vertex count and then three floats per
                ' vertex.
                Case Gl.GL_POLYGON_TOKEN
                    i += 1
                    PolylineCount = CInt(outBuffer(i))
                    hitPolyline = New AS_Polyline()
                    For ii = 0 To PolylineCount - 1
                        i += 1
                        x = outBuffer(i)
                        i += 1
                        y = outBuffer(i)
                        i += 1
                        z = outBuffer(i)
                        hitPolyline.Add(New AS_Vertex2d(x, y))
                    Next
                    ' Polygons with fewer than 3 vertices are dropped. The rest are closed before
                    ' being stored as hit areas.
                    If hitPolyline.Count > 2 Then
                        hitPolyline.Close()
                        mitPoly = New AS_HitArea(hitPolyline, CInt(tokenPassThrough))
                        _ModelHitAreas.Add(mitPoly)
                    End If
                Case Gl.GL_BITMAP_TOKEN
                Case Gl.GL_DRAW_PIXEL_TOKEN
                Case Gl.GL_COPY_PIXEL_TOKEN

            End Select
        Next

        ' The hit-area bounds are reset on each call.
        _ModelHitMaxima = New AS_BoundingBox2d
        If _ModelHitAreas.Count > 0 Then
            Dim dblX1 As Double = 0
            Dim dblX As Double = 0
            Dim dblY1 As Double = 0
            Dim dblY As Double = 0
            _ModelHitMaxima = New AS_BoundingBox2d(dblX, dblX1, dblY, dblY1)
        End If


    End Sub
End Class
