' Builds screen-space snap data for the model view in two ways: by projecting model line segments
' through the camera, and by reading OpenGL feedback output. ModelSpaceFeedbackInit walks the
' linked chain of glDrawLines entries of each visible, undeleted entity. It clips each segment at
' the near plane, maps it to pixel coordinates and fills the shared _FeedbackLines array and
' _FeedbackLinesCount. CurveFeedback runs the same projection for one entity and writes after the
' current count. Both read the camera, _NearPlane, _ScreenHeight and _AspectRatio, reallocate
' _FeedbackLines on overflow and walk the data at most twice. ZeichenkreuzFeedback renders display
' list WORLD_LIST + 9 in OpenGL feedback mode and turns the returned primitives into hit areas and
' their overall bounding box.
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports Tao.OpenGl

Partial Public Class AS_glDrawing


    'Punktfang Modelspace

    Public Function ModelSpaceFeedbackInit(ByVal pModelView As AS_ModelView) As Boolean

        ' Returns True after projecting the segments of every visible, undeleted entity into
        ' _FeedbackLines. It returns False as soon as ModelFeedback_MustUpdate is set again during
        ' a DoEvents call, and then _FeedbackLinesCount keeps its earlier value. The whole body is
        ' skipped, still returning True, when the view is perspective and _NearPlane is not above
        ' IdentischToleranz, because the perspective mapping divides by _NearPlane and by lw,
        ' which is derived from it.
        Dim panMod As Double
        Dim isOrtho As Boolean = _DrawEngine.IsOrtho

        Dim istCliptAnP1 As Boolean
        Dim istCliptAnP2 As Boolean
        Dim IsOk As Boolean
        Dim penp1 As AS_Point3d
        Dim penp2 As AS_Point3d
        Dim panp1 As AS_Point3d
        Dim panp2 As AS_Point3d
        Dim pBildP1 As AS_Point2d
        Dim pBildP2 As AS_Point2d
        Dim k As Integer
        Dim isLineClippedatNearP1 As Boolean
        Dim isLineClippedatNearP2 As Boolean
        Dim isLineClippedatNear As Boolean
        ' Depth of each endpoint in front of the eye: (EyePoint - P) dotted with the camera Z
        ' axis. A point counts as visible only when this exceeds _NearPlane + IdentischToleranz.
        Dim EyeAbstandP1 As Double
        Dim EyeAbstandP2 As Double
        Dim EyeKoordP1 As Double
        Dim EyeKoordP2 As Double
        Dim EyeKoordP3 As Double
        Dim ClippfaktorP1P2 As Double
        Dim BezugsbreiteBP As Double
        Dim VektorX1 As Double
        Dim VektorX2 As Double
        Dim VektorX3 As Double
        Dim VektorY1 As Double
        Dim VektorY2 As Double
        Dim VektorY3 As Double
        Dim VektorZ1 As Double
        Dim VektorZ2 As Double
        Dim VektorZ3 As Double
        ' True while prex1..prez1, DepthP2 and preBildX/preBildY hold the unclipped P2 of the last
        ' processed segment, so that a following segment starting at that point can reuse its
        ' projection.
        Dim PreLinieIstGueltig As Boolean
        Dim DepthP2, BildP1X, BildP1Y, BildP2X, BildP2Y As Double
        ' World coordinates of the current segment's start (lu, lv, lz) and end (ru, rv, rz);
        ' clipping moves one of them onto the near plane before projection.
        Dim lu, lv, lz, ru, rv, rz As Double
        Dim prex1, prey1, prez1, preBildX, preBildY As Double
        Dim lw, rw As Double
        Dim index As Integer
        ' Pixel extent of the current segment: btx/bty are its minimum and maximum X,
        ' schMin/schMax its minimum and maximum Y.
        Dim btx, bty, schMin, schMax As Double
        Dim ZaehlerDoEvents As Integer
        ' Set when an accepted segment no longer fits in _FeedbackLines; counting continues so the
        ' array can be resized to the full need and the walk repeated.
        Dim luTri As Boolean
        Dim sr As TimeSpan
        Dim dauer As Double

        'Koeffizienten für Bildschirmkoordinaten Berechnung
        If _NearPlane > IdentischToleranz OrElse isOrtho Then

            ' Records DrawModelFaces(True) into display list WORLD_LIST + 14 with GL_COMPILE, so
            ' the list is rebuilt on each call but nothing is drawn here.
            GL.glNewList(WORLD_LIST + 14, GL.GL_COMPILE)
            DrawModelFaces(True)
            GL.glEndList()

            penp1 = Nothing
            penp2 = Nothing
            Dim ti As Single = 0
            Dim tk As Integer = 0
            k = 0

            'Berechnung des linken und rechten Bildfensterrandes
            lw = 0
            rw = 0
            ' In ortho mode OrtoHeight is the world distance from the view centre to the top edge:
            ' with _ScreenHeight 600 and OrtoHeight 10, a vertical view offset of 5 lands at 300 +
            ' 5 / (20 / 600) = 450 pixels.
            BezugsbreiteBP = _glCamera.OrtoHeight
            If isOrtho = False Then
                ' lw is half the window height on the near plane and rw the pixels per world unit
                ' at that distance; with lw 1 and _ScreenHeight 600, rw is 300. Both stay 0 in
                ' ortho mode, which does not use them.
                lw = _NearPlane * Mathe.Tan(_FieldOfView / 2)
                rw = (1 / lw) * _ScreenHeight / 2
            End If

            EyeKoordP1 = _glCamera.EyePoint.X
            EyeKoordP2 = _glCamera.EyePoint.Y
            EyeKoordP3 = _glCamera.EyePoint.Z

            ' Camera axes: dotting an offset from the eye with VektorX and VektorY gives its
            ' horizontal and vertical view offset, and dotting with VektorZ gives its depth. They
            ' are copied to locals so the per-segment loop reads plain values.
            VektorX1 = _glCamera.TargetKoord.VektorX.X
            VektorX2 = _glCamera.TargetKoord.VektorX.Y
            VektorX3 = _glCamera.TargetKoord.VektorX.Z

            VektorY1 = _glCamera.TargetKoord.VektorY.X
            VektorY2 = _glCamera.TargetKoord.VektorY.Y
            VektorY3 = _glCamera.TargetKoord.VektorY.Z

            VektorZ1 = _glCamera.TargetKoord.VektorZ.X
            VektorZ2 = _glCamera.TargetKoord.VektorZ.Y
            VektorZ3 = _glCamera.TargetKoord.VektorZ.Z

            'Variablen für das erste Durchlaufen
            isLineClippedatNearP1 = False
            isLineClippedatNearP2 = False
            pBildP1 = Nothing
            pBildP2 = Nothing

            ' Model hit areas are emptied and their maxima reset here; the loop below fills only
            ' _FeedbackLines.
            _ModelHitAreas.Clear()
            panp1 = New AS_Point3d
            panp2 = New AS_Point3d
            istCliptAnP1 = False
            istCliptAnP2 = False
            BildP1X = 0
            BildP1Y = 0
            BildP2X = 0
            BildP2Y = 0
            IsOk = False
            EyeAbstandP1 = 0
            EyeAbstandP2 = 0
            ClippfaktorP1P2 = 0
            panMod = 0
            lu = 0
            lv = 0
            lz = 0
            ru = 0
            rv = 0
            rz = 0

            _ModelHitMaxima = New AS_BoundingBox2d()

            ' Times the projection run; the elapsed milliseconds end up in dauer at the end.
            Dim sw As Stopwatch = Stopwatch.StartNew()

            DepthP2 = 0
            prex1 = 0
            prey1 = 0
            prez1 = 0
            preBildX = 0
            preBildY = 0
            PreLinieIstGueltig = False
            isLineClippedatNear = True
            luTri = False
            ZaehlerDoEvents = 0
            ' Cleared first so that only a request raised during this run, while DoEvents
            ' processes messages, aborts it.
            pModelView.ModelFeedback_MustUpdate = False

            Dim Durchlauf As Integer
            Durchlauf = 0
            ' At most two passes: a second one runs only after the first overflowed _FeedbackLines
            ' and the array was reallocated.
            Do While True

                'BoundingBox Anfang herstellen
                btx = 0
                bty = 0
                schMin = 0
                schMax = 0

                'Einschränken der Schleife
                index = -1

                ' index, the last used slot in _FeedbackLines, restarts at -1 on each pass, so a
                ' second pass rewrites the array from slot 0.
                Dim ei As Integer
                Dim anz As Integer = _DrawEngine.ModelSpace.EntitiesCount
                Dim GlDrawLineNI As Integer = 0
                For ei = 0 To anz - 1
                    If AS_ModelSpace.Entities(ei).IsVisible = True AndAlso AS_ModelSpace.Entities(ei).IsDeleted = False Then

                        ' glLineStartIndex is the entity's first glDrawLines entry; values below 1
                        ' mean the entity has no segments to walk.
                        GlDrawLineNI = AS_ModelSpace.Entities(ei).glLineStartIndex

                        If GlDrawLineNI > 0 Then

                            Dim i4 As Integer
                            ' i4 only limits the chain walk to glDrawLinesCount steps; the segment
                            ' actually visited is GlDrawLineNI, which follows NextIndex until it
                            ' drops below 1.
                            For i4 = 0 To AS_DrawEngine.glDrawLinesCount - 1

                                ' Deleted or non-clickable segments are skipped but still advance
                                ' the chain and the DoEvents counter. They also break the reuse
                                ' chain, so the next segment is projected from scratch.
                                If AS_DrawEngine.glDrawLines(GlDrawLineNI).IsDeleted = True OrElse AS_DrawEngine.glDrawLines(GlDrawLineNI).EnableClickType = AS_KlickType.None Then PreLinieIstGueltig = False : GoTo Weiter

                                ' Reuse path: when this segment's P1 matches the stored end of the
                                ' previous segment within IdentischToleranz on every axis, P1's
                                ' depth and pixel position are taken over and only P2 is computed.
                                If PreLinieIstGueltig = True AndAlso (Math.Abs(prex1 - AS_DrawEngine.glDrawLines(GlDrawLineNI).p1X) < IdentischToleranz) AndAlso (Math.Abs(prey1 - AS_DrawEngine.glDrawLines(GlDrawLineNI).p1Y) < IdentischToleranz) AndAlso (Math.Abs(prez1 - AS_DrawEngine.glDrawLines(GlDrawLineNI).p1Z) < IdentischToleranz) Then 'übernehme erste Koordinaten
                                    'Koordinaten sind übernommen geblieben

                                    IsOk = True

                                    ru = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2X
                                    rv = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2Y
                                    rz = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2Z

                                    ' P1's depth is the stored depth of the previous end, and the
                                    ' clip factor below is measured against it.
                                    EyeAbstandP1 = DepthP2

                                    'entfernung Objektpunkt P2 speichern
                                    EyeAbstandP2 = (EyeKoordP1 - ru) * VektorZ1 + (EyeKoordP2 - rv) * VektorZ2 + (EyeKoordP3 - rz) * VektorZ3

                                    ' Only P2 can fall behind the near plane here; if it does and
                                    ' the depths differ, the stored P1 is copied into lu..lz so
                                    ' that P2 can be pulled toward it.
                                    isLineClippedatNearP2 = False
                                    If EyeAbstandP2 > _NearPlane + IdentischToleranz Then
                                    Else
                                        If Math.Abs(EyeAbstandP2 - EyeAbstandP1) > IdentischToleranz Then
                                            isLineClippedatNearP2 = True
                                            ' Factor s moves P2 along the line by s times (P2 -
                                            ' P1), negative when P2 is behind. For example, depths
                                            ' P1 3, P2 0.5 and near 1 give s = -0.5 / 2.5 = -0.2,
                                            ' and P2's new depth is 0.5 + 0.2 * 2.5 = 1.
                                            ClippfaktorP1P2 = (EyeAbstandP2 - _NearPlane) / (EyeAbstandP1 - EyeAbstandP2)
                                            lu = prex1
                                            lv = prey1
                                            lz = prez1

                                            EyeAbstandP2 = _NearPlane
                                            ru = ru + (ru - lu) * ClippfaktorP1P2
                                            rv = rv + (rv - lv) * ClippfaktorP1P2
                                            rz = rz + (rz - lz) * ClippfaktorP1P2

                                        End If
                                    End If

                                    'speichern der Bildschirmkoordinaten für Dimcheck
                                    BildP1Y = preBildY
                                    ' P1's pixel position is the previous segment's P2 result,
                                    ' already on screen scale.
                                    BildP1X = preBildX

                                    'Bildschirmkoordinaten Berechnung
                                    BildP2X = (ru - EyeKoordP1) * VektorX1 + (rv - EyeKoordP2) * VektorX2 + (rz - EyeKoordP3) * VektorX3
                                    ' The offset of P2 from the eye, dotted with VektorX and
                                    ' VektorY, is its view-plane offset. It is then scaled and
                                    ' shifted so the view centre sits at (_ScreenHeight *
                                    ' _AspectRatio / 2, _ScreenHeight / 2).
                                    BildP2Y = (ru - EyeKoordP1) * VektorY1 + (rv - EyeKoordP2) * VektorY2 + (rz - EyeKoordP3) * VektorY3
                                    If isOrtho = True Then
                                        ' Ortho scale is _ScreenHeight / (2 * OrtoHeight) pixels
                                        ' per world unit, independent of depth.
                                        BildP2Y = _ScreenHeight / 2 + BildP2Y / (BezugsbreiteBP * 2 / _ScreenHeight)
                                        BildP2X = _ScreenHeight * _AspectRatio / 2 + BildP2X / (BezugsbreiteBP * 2 / _ScreenHeight)
                                    Else
                                        ' Perspective: panMod is depth over near distance, so
                                        ' offsets shrink with depth. With rw 300 and _NearPlane 1,
                                        ' an offset of 2 at depth 4 maps to 300 + 2 / 4 * 300 =
                                        ' 450 pixels.
                                        panMod = EyeAbstandP2 / _NearPlane
                                        BildP2Y = _ScreenHeight / 2 + BildP2Y / panMod * rw
                                        BildP2X = _ScreenHeight * _AspectRatio / 2 + BildP2X / panMod * rw
                                    End If

                                Else : PreLinieIstGueltig = False  'Falls Koordinatenübernahme nicht verwendet wird muss Identisch Kontrolle auf falsch gesetzt werden

                                    'Linie kann direkt verarbeitet werden oder ist gar nicht im Sichtbereich
                                    lu = AS_DrawEngine.glDrawLines(GlDrawLineNI).p1X
                                    ' Fresh path: both endpoints are read and both depths
                                    ' computed, then the segment is dropped, kept whole or clipped
                                    ' at one end.
                                    lv = AS_DrawEngine.glDrawLines(GlDrawLineNI).p1Y
                                    lz = AS_DrawEngine.glDrawLines(GlDrawLineNI).p1Z
                                    ru = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2X
                                    rv = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2Y
                                    rz = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2Z
                                    'entfernung Sichtbereichsvektor AS_glCamera.EyePoint.X erster Punkt
                                    EyeAbstandP1 = (EyeKoordP1 - lu) * VektorZ1 + (EyeKoordP2 - lv) * VektorZ2 + (EyeKoordP3 - lz) * VektorZ3
                                    'entfernung Sichtbereichsvektor AS_glCamera.EyePoint.X zweiter Punkt
                                    EyeAbstandP2 = (EyeKoordP1 - ru) * VektorZ1 + (EyeKoordP2 - rv) * VektorZ2 + (EyeKoordP3 - rz) * VektorZ3

                                    ' A segment with neither end beyond _NearPlane +
                                    ' IdentischToleranz cannot be seen and gets IsOk False; no
                                    ' projection is done for it.
                                    If (EyeAbstandP1 > _NearPlane + IdentischToleranz) OrElse (EyeAbstandP2 > _NearPlane + IdentischToleranz) Then
                                        IsOk = True
                                        isLineClippedatNearP1 = False
                                        isLineClippedatNearP2 = False
                                        If (EyeAbstandP1 > _NearPlane + IdentischToleranz) AndAlso (EyeAbstandP2 > _NearPlane + IdentischToleranz) Then
                                            'Alle Linien Punkte im sichtbaren Bereich
                                        Else

                                            ' When the two depths are within IdentischToleranz of
                                            ' each other, the clip factor's denominator would be
                                            ' near zero, so no clipping is done and the points are
                                            ' projected as they are.
                                            If Math.Abs(EyeAbstandP2 - EyeAbstandP1) > IdentischToleranz Then

                                                If EyeAbstandP2 > _NearPlane + IdentischToleranz Then
                                                    'Clipt erster Linienpunkt 
                                                    isLineClippedatNearP1 = True
                                                    ' t is the fraction along P1 to P2 where depth
                                                    ' reaches _NearPlane. Depths P1 0.5, P2 3 and near 1
                                                    ' give t = (0.5 - 1) / (0.5 - 3) = 0.2, so P1 moves
                                                    ' a fifth of the way to P2 and its depth becomes 0.5
                                                    ' + 0.2 * 2.5 = 1.
                                                    ClippfaktorP1P2 = (EyeAbstandP1 - _NearPlane) / (EyeAbstandP1 - EyeAbstandP2)
                                                    EyeAbstandP1 = _NearPlane
                                                    lu = lu + (ru - lu) * ClippfaktorP1P2
                                                    lv = lv + (rv - lv) * ClippfaktorP1P2
                                                    lz = lz + (rz - lz) * ClippfaktorP1P2
                                                Else
                                                    'Clipt zweiter Linienpunkt 
                                                    isLineClippedatNearP2 = True
                                                    ' Same clip from the P2 side, with the factor
                                                    ' measured outward from P2 as in the reuse path.
                                                    ' P2's depth is then set to _NearPlane so its
                                                    ' perspective scale uses the clipped point.
                                                    ClippfaktorP1P2 = (EyeAbstandP2 - _NearPlane) / (EyeAbstandP1 - EyeAbstandP2)
                                                    EyeAbstandP2 = _NearPlane
                                                    ru = ru + (ru - lu) * ClippfaktorP1P2
                                                    rv = rv + (rv - lv) * ClippfaktorP1P2
                                                    rz = rz + (rz - lz) * ClippfaktorP1P2

                                                End If
                                            End If
                                        End If

                                        'Bildschirmkoordinaten Berechnung
                                        BildP1X = (lu - EyeKoordP1) * VektorX1 + (lv - EyeKoordP2) * VektorX2 + (lz - EyeKoordP3) * VektorX3
                                        ' Each endpoint is scaled with its own depth: panMod uses
                                        ' EyeAbstandP1 here and EyeAbstandP2 below, so in
                                        ' perspective the two ends of a slanted segment get
                                        ' different scales.
                                        BildP1Y = (lu - EyeKoordP1) * VektorY1 + (lv - EyeKoordP2) * VektorY2 + (lz - EyeKoordP3) * VektorY3
                                        If isOrtho = True Then
                                            BildP1Y = _ScreenHeight / 2 + BildP1Y / (BezugsbreiteBP * 2 / _ScreenHeight)
                                            BildP1X = _ScreenHeight * _AspectRatio / 2 + BildP1X / (BezugsbreiteBP * 2 / _ScreenHeight)
                                        Else
                                            panMod = EyeAbstandP1 / _NearPlane
                                            BildP1Y = _ScreenHeight / 2 + BildP1Y / panMod * rw
                                            BildP1X = _ScreenHeight * _AspectRatio / 2 + BildP1X / panMod * rw
                                        End If

                                        BildP2X = (ru - EyeKoordP1) * VektorX1 + (rv - EyeKoordP2) * VektorX2 + (rz - EyeKoordP3) * VektorX3
                                        BildP2Y = (ru - EyeKoordP1) * VektorY1 + (rv - EyeKoordP2) * VektorY2 + (rz - EyeKoordP3) * VektorY3
                                        If isOrtho = True Then
                                            BildP2Y = _ScreenHeight / 2 + BildP2Y / (BezugsbreiteBP * 2 / _ScreenHeight)
                                            BildP2X = _ScreenHeight * _AspectRatio / 2 + BildP2X / (BezugsbreiteBP * 2 / _ScreenHeight)
                                        Else
                                            panMod = EyeAbstandP2 / _NearPlane
                                            BildP2Y = _ScreenHeight / 2 + BildP2Y / panMod * rw
                                            BildP2X = _ScreenHeight * _AspectRatio / 2 + BildP2X / panMod * rw
                                        End If

                                    Else : IsOk = False

                                    End If
                                End If


                                'In der Bildschirmfeedbackliste hinzufügen
                                If IsOk Then

                                    ' Only an unclipped P2 is kept for reuse, because a clipped P2
                                    ' is a point on the near plane rather than the real end the
                                    ' next segment would start from.
                                    If isLineClippedatNearP2 = False Then
                                        'Variablen füllen für den Übernahmefall
                                        PreLinieIstGueltig = True
                                        DepthP2 = EyeAbstandP2
                                        prex1 = ru
                                        prey1 = rv
                                        prez1 = rz
                                        preBildX = BildP2X
                                        preBildY = BildP2Y
                                    End If

                                    ' The reuse values are stored before the visibility tests
                                    ' below, so an off-screen segment can still pass its end on.
                                    ' Here a segment whose pixel Y range lies wholly above
                                    ' _ScreenHeight or wholly below 0 is dropped.
                                    schMin = BildP1Y
                                    schMax = BildP2Y
                                    If BildP2Y < BildP1Y Then
                                        schMin = BildP2Y
                                        schMax = BildP1Y
                                    End If

                                    'Abdecken
                                    If schMin > _ScreenHeight OrElse schMax < 0 Then IsOk = False

                                    ' Same test on X against the width _ScreenHeight *
                                    ' _AspectRatio. Only ranges are compared, so a segment
                                    ' crossing the screen with both ends outside it is kept.
                                    btx = BildP1X
                                    bty = BildP2X
                                    If BildP2X < BildP1X Then
                                        btx = BildP2X
                                        bty = BildP1X
                                    End If
                                    If btx > _ScreenHeight * _AspectRatio OrElse bty < 0 Then IsOk = False

                                    If IsOk = True Then
                                        index += 1
                                        ' index counts every accepted segment, even past capacity,
                                        ' but only slots below _FeedbackLinesDimCount - 1 are
                                        ' written; the first segment that does not fit sets luTri.
                                        ' With _FeedbackLinesDimCount 1000, slots 0 to 998 are
                                        ' filled.
                                        If index < _FeedbackLinesDimCount - 1 Then

                                            _FeedbackLines(index).p1X = BildP1X
                                            _FeedbackLines(index).p1Y = BildP1Y
                                            _FeedbackLines(index).p2X = BildP2X
                                            _FeedbackLines(index).p2Y = BildP2Y
                                            ' Token is the glDrawLines index of the segment,
                                            ' linking the screen line back to its model data;
                                            ' MinX..MaxY store the pixel box found above.
                                            _FeedbackLines(index).Token = GlDrawLineNI
                                            _FeedbackLines(index).MinX = btx
                                            _FeedbackLines(index).MaxX = bty
                                            _FeedbackLines(index).MinY = schMin
                                            _FeedbackLines(index).MaxY = schMax

                                            ' The click type either copies the near-plane clip
                                            ' flags or forces a flag to True: Full and
                                            ' WithExtendP2 copy both, OnlyCenter forces both, NoP2
                                            ' and WithExtendP1 force P2, and NoP1 and WithExtend
                                            ' force P1. Any other value leaves the slot's flags as
                                            ' they were.
                                            Select Case AS_DrawEngine.glDrawLines(GlDrawLineNI).EnableClickType
                                                Case Is = AS_KlickType.Full
                                                    _FeedbackLines(index).IsClippedAtP1 = isLineClippedatNearP1
                                                    _FeedbackLines(index).IsClippedAtP2 = isLineClippedatNearP2
                                                Case Is = AS_KlickType.NoP2
                                                    _FeedbackLines(index).IsClippedAtP1 = isLineClippedatNearP1
                                                    _FeedbackLines(index).IsClippedAtP2 = True
                                                Case Is = AS_KlickType.NoP1
                                                    _FeedbackLines(index).IsClippedAtP1 = True
                                                    _FeedbackLines(index).IsClippedAtP2 = isLineClippedatNearP2
                                                Case Is = AS_KlickType.OnlyCenter
                                                    _FeedbackLines(index).IsClippedAtP1 = True
                                                    _FeedbackLines(index).IsClippedAtP2 = True
                                                Case Is = AS_KlickType.WithExtendP2
                                                    _FeedbackLines(index).IsClippedAtP1 = isLineClippedatNearP1
                                                    _FeedbackLines(index).IsClippedAtP2 = isLineClippedatNearP2
                                                Case Is = AS_KlickType.WithExtendP1
                                                    _FeedbackLines(index).IsClippedAtP1 = isLineClippedatNearP1
                                                    _FeedbackLines(index).IsClippedAtP2 = True
                                                Case Is = AS_KlickType.WithExtend
                                                    _FeedbackLines(index).IsClippedAtP1 = True
                                                    _FeedbackLines(index).IsClippedAtP2 = isLineClippedatNearP2
                                            End Select

                                        Else : luTri = True
                                        End If
                                    End If
                                End If

' Every 200 visited segments, skipped ones included, DoEvents lets the UI run; that is the only
' point where ModelFeedback_MustUpdate can be set again during the walk.
Weiter:                         ZaehlerDoEvents = ZaehlerDoEvents + 1
                                If ZaehlerDoEvents = 200 Then
                                    Call System.Windows.Forms.Application.DoEvents()
                                    ZaehlerDoEvents = 0
                                End If

                                'Schleifen Abbruchbedingung durch neues Feedback
                                If pModelView.ModelFeedback_MustUpdate = True Then
                                    ' Aborting returns before _FeedbackLinesCount is updated, so
                                    ' slots written in this run are not counted.
                                    Return False
                                End If

                                'Nächste Front polylinie mit den gleichen Eigenschaften
                                GlDrawLineNI = AS_DrawEngine.glDrawLines(GlDrawLineNI).NextIndex 'NeueZeichenreihenfolge

                                ' A NextIndex below 1 ends this entity's chain and moves on to the
                                ' next entity.
                                If GlDrawLineNI < 1 Then GoTo NaechstesObjekt
                            Next

                        End If
                    End If
NaechstesObjekt:
                Next

                ' Also set after an overflow, where it counts more segments than were written; the
                ' second pass sets it again.
                _FeedbackLinesCount = index + 1

                If luTri = True Then
                    ' The new size leaves 100000 spare slots beyond the count just found; for
                    ' example, index 1499 gives 101499. ReDim without Preserve creates a fresh
                    ' array, which the second pass refills from slot 0.
                    _FeedbackLinesDimCount = index + 100000
                    ReDim _FeedbackLines(_FeedbackLinesDimCount)
                    luTri = False
                Else : Exit Do
                End If

                ' Durchlauf caps the entity walk at two passes.
                Durchlauf += 1
                If Durchlauf = 2 Then Exit Do
            Loop

            ' Left False on normal completion, as on entry.
            pModelView.ModelFeedback_MustUpdate = False

            ' dauer holds the run time in milliseconds; it is not returned.
            sw.Stop()
            sr = sw.Elapsed
            dauer = sr.TotalMilliseconds

        End If


        Return True

    End Function

    ''' <summary>
    ''' Projects the glDrawLines chain of the single entity i1 with the same clipping and pixel
    ''' mapping as ModelSpaceFeedbackInit and writes accepted segments into _FeedbackLines after
    ''' _FeedbackLinesCount. It returns the last slot index written, _FeedbackLinesCount when
    ''' nothing was accepted, or -1 when the near-plane guard skips the work. It does not change
    ''' _FeedbackLinesCount and, unlike the full walk, has no DoEvents call or abort check.
    ''' </summary>
    Public Function CurveFeedback(ByVal pModelView As AS_ModelView, ByVal i1 As Integer) As Integer

        Dim panMod As Double
        Dim isOrtho As Boolean = _DrawEngine.IsOrtho

        Dim cf As Integer
        ' Stays -1 when the perspective near-plane guard fails.
        cf = -1

        Dim istCliptAnP1 As Boolean
        Dim istCliptAnP2 As Boolean
        Dim IsOk As Boolean
        Dim penp1 As AS_Point3d
        Dim penp2 As AS_Point3d
        Dim panp1 As AS_Point3d
        Dim panp2 As AS_Point3d
        Dim pBildP1 As AS_Point2d
        Dim pBildP2 As AS_Point2d
        Dim k As Integer
        Dim isLineClippedatNearP1 As Boolean
        Dim isLineClippedatNearP2 As Boolean
        Dim isLineClippedatNear As Boolean
        Dim EyeAbstandP1 As Double
        Dim EyeAbstandP2 As Double
        Dim EyeKoordP1 As Double
        Dim EyeKoordP2 As Double
        Dim EyeKoordP3 As Double
        Dim ClippfaktorP1P2 As Double
        Dim BezugsbreiteBP As Double
        Dim VektorX1 As Double
        Dim VektorX2 As Double
        Dim VektorX3 As Double
        Dim VektorY1 As Double
        Dim VektorY2 As Double
        Dim VektorY3 As Double
        Dim VektorZ1 As Double
        Dim VektorZ2 As Double
        Dim VektorZ3 As Double
        Dim PreLinieIstGueltig As Boolean
        Dim DepthP2, BildP1X, BildP1Y, BildP2X, BildP2Y As Double
        Dim lu, lv, lz, ru, rv, rz As Double
        Dim prex1, prey1, prez1, preBildX, preBildY As Double
        Dim lw, rw As Double
        Dim btx, bty, schMin, schMax As Double
        Dim ZaehlerDoEvents As Integer
        Dim luTri As Boolean

        'Koeffizienten für Bildschirmkoordinaten Berechnung
        If _NearPlane > IdentischToleranz OrElse isOrtho Then

            ' Camera setup matches ModelSpaceFeedbackInit: lw and rw for perspective, OrtoHeight
            ' for ortho, and the eye point and camera axes copied to locals.
            penp1 = Nothing
            penp2 = Nothing
            Dim ti As Single = 0
            Dim tk As Integer = 0
            k = 0

            'Berechnung des linken und rechten Bildfensterrandes
            lw = 0
            rw = 0
            BezugsbreiteBP = _glCamera.OrtoHeight
            If isOrtho = False Then
                lw = _NearPlane * Mathe.Tan(_FieldOfView / 2)
                rw = (1 / lw) * _ScreenHeight / 2
            End If

            EyeKoordP1 = _glCamera.EyePoint.X
            EyeKoordP2 = _glCamera.EyePoint.Y
            EyeKoordP3 = _glCamera.EyePoint.Z

            VektorX1 = _glCamera.TargetKoord.VektorX.X
            VektorX2 = _glCamera.TargetKoord.VektorX.Y
            VektorX3 = _glCamera.TargetKoord.VektorX.Z

            VektorY1 = _glCamera.TargetKoord.VektorY.X
            VektorY2 = _glCamera.TargetKoord.VektorY.Y
            VektorY3 = _glCamera.TargetKoord.VektorY.Z

            VektorZ1 = _glCamera.TargetKoord.VektorZ.X
            VektorZ2 = _glCamera.TargetKoord.VektorZ.Y
            VektorZ3 = _glCamera.TargetKoord.VektorZ.Z

            'Variablen für das erste Durchlaufen
            isLineClippedatNearP1 = False
            isLineClippedatNearP2 = False
            pBildP1 = Nothing
            pBildP2 = Nothing

            panp1 = New AS_Point3d
            panp2 = New AS_Point3d
            istCliptAnP1 = False
            istCliptAnP2 = False
            BildP1X = 0
            BildP1Y = 0
            BildP2X = 0
            BildP2Y = 0
            IsOk = False
            EyeAbstandP1 = 0
            EyeAbstandP2 = 0
            ClippfaktorP1P2 = 0
            panMod = 0
            lu = 0
            lv = 0
            lz = 0
            ru = 0
            rv = 0
            rz = 0

            Dim sw As Stopwatch = Stopwatch.StartNew()

            DepthP2 = 0
            prex1 = 0
            prey1 = 0
            prez1 = 0
            preBildX = 0
            preBildY = 0
            PreLinieIstGueltig = False
            isLineClippedatNear = True
            luTri = False
            ZaehlerDoEvents = 0
            ' The flag is cleared here but not tested anywhere in this method.
            pModelView.ModelFeedback_MustUpdate = False

            Dim Durchlauf As Integer
            Durchlauf = 0
            Do While True

                btx = 0
                bty = 0
                schMin = 0
                schMax = 0
                ' cf restarts from _FeedbackLinesCount on each pass, so a second pass writes to
                ' the same slots again.
                cf = _FeedbackLinesCount

                Dim GlDrawLineNI As Integer = 0
                ' Only entity i1 is examined; if it is hidden, deleted or has no segments, the
                ' pass ends with cf equal to _FeedbackLinesCount.
                If AS_ModelSpace.Entities(i1).IsVisible = True AndAlso AS_ModelSpace.Entities(i1).IsDeleted = False Then

                    GlDrawLineNI = AS_ModelSpace.Entities(i1).glLineStartIndex

                    If GlDrawLineNI > 0 Then

                        Dim i4 As Integer
                        ' As in the full walk, i4 only limits the number of NextIndex steps.
                        For i4 = 0 To AS_DrawEngine.glDrawLinesCount - 1

                            ' A skipped segment clears the reuse state and jumps straight to the
                            ' chain step.
                            If AS_DrawEngine.glDrawLines(GlDrawLineNI).IsDeleted = True OrElse AS_DrawEngine.glDrawLines(GlDrawLineNI).EnableClickType = AS_KlickType.None Then PreLinieIstGueltig = False : GoTo Weiter

                            ' Reuse path as in ModelSpaceFeedbackInit: P1 comes from the stored
                            ' end of the last kept segment, and P2 is clipped toward it if it is
                            ' behind the near plane.
                            If PreLinieIstGueltig = True AndAlso (Math.Abs(prex1 - AS_DrawEngine.glDrawLines(GlDrawLineNI).p1X) < IdentischToleranz) AndAlso (Math.Abs(prey1 - AS_DrawEngine.glDrawLines(GlDrawLineNI).p1Y) < IdentischToleranz) AndAlso (Math.Abs(prez1 - AS_DrawEngine.glDrawLines(GlDrawLineNI).p1Z) < IdentischToleranz) Then 'übernehme erste Koordinaten
                                'Koordinaten sind übernommen geblieben

                                IsOk = True

                                ru = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2X
                                rv = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2Y
                                rz = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2Z

                                EyeAbstandP1 = DepthP2

                                'entfernung Objektpunkt P2 speichern
                                EyeAbstandP2 = (EyeKoordP1 - ru) * VektorZ1 + (EyeKoordP2 - rv) * VektorZ2 + (EyeKoordP3 - rz) * VektorZ3

                                isLineClippedatNearP2 = False
                                If EyeAbstandP2 > _NearPlane + IdentischToleranz Then
                                Else
                                    If Math.Abs(EyeAbstandP2 - EyeAbstandP1) > IdentischToleranz Then
                                        isLineClippedatNearP2 = True
                                        ' Depths P1 3, P2 0.5 and near 1 give -0.2, moving P2 back
                                        ' toward P1 until its depth is exactly 1.
                                        ClippfaktorP1P2 = (EyeAbstandP2 - _NearPlane) / (EyeAbstandP1 - EyeAbstandP2)
                                        lu = prex1
                                        lv = prey1
                                        lz = prez1
                                        EyeAbstandP2 = _NearPlane
                                        ru = ru + (ru - lu) * ClippfaktorP1P2
                                        rv = rv + (rv - lv) * ClippfaktorP1P2
                                        rz = rz + (rz - lz) * ClippfaktorP1P2
                                    End If
                                End If

                                'speichern der Bildschirmkoordinaten für Dimcheck
                                BildP1Y = preBildY
                                ' Taken over from the previous segment's projected P2.
                                BildP1X = preBildX

                                'Bildschirmkoordinaten Berechnung
                                BildP2X = (ru - EyeKoordP1) * VektorX1 + (rv - EyeKoordP2) * VektorX2 + (rz - EyeKoordP3) * VektorX3
                                BildP2Y = (ru - EyeKoordP1) * VektorY1 + (rv - EyeKoordP2) * VektorY2 + (rz - EyeKoordP3) * VektorY3
                                If isOrtho = True Then
                                    BildP2Y = _ScreenHeight / 2 + BildP2Y / (BezugsbreiteBP * 2 / _ScreenHeight)
                                    BildP2X = _ScreenHeight * _AspectRatio / 2 + BildP2X / (BezugsbreiteBP * 2 / _ScreenHeight)
                                Else
                                    panMod = EyeAbstandP2 / _NearPlane
                                    BildP2Y = _ScreenHeight / 2 + BildP2Y / panMod * rw
                                    BildP2X = _ScreenHeight * _AspectRatio / 2 + BildP2X / panMod * rw
                                End If

                            Else : PreLinieIstGueltig = False  'Falls Koordinatenübernahme nicht verwendet wird muss Identisch Kontrolle auf falsch gesetzt werden

                                'Linie kann direkt verarbeitet werden oder ist gar nicht im Sichtbereich
                                lu = AS_DrawEngine.glDrawLines(GlDrawLineNI).p1X
                                lv = AS_DrawEngine.glDrawLines(GlDrawLineNI).p1Y
                                lz = AS_DrawEngine.glDrawLines(GlDrawLineNI).p1Z
                                ru = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2X
                                rv = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2Y
                                rz = AS_DrawEngine.glDrawLines(GlDrawLineNI).p2Z

                                'entfernung Sichtbereichsvektor AS_glCamera.EyePoint.X erster Punkt
                                EyeAbstandP1 = (EyeKoordP1 - lu) * VektorZ1 + (EyeKoordP2 - lv) * VektorZ2 + (EyeKoordP3 - lz) * VektorZ3
                                'entfernung Sichtbereichsvektor AS_glCamera.EyePoint.X zweiter Punkt
                                EyeAbstandP2 = (EyeKoordP1 - ru) * VektorZ1 + (EyeKoordP2 - rv) * VektorZ2 + (EyeKoordP3 - rz) * VektorZ3

                                ' Rejected when neither end lies beyond _NearPlane +
                                ' IdentischToleranz; otherwise kept whole or clipped at the end
                                ' that lies behind.
                                If (EyeAbstandP1 > _NearPlane + IdentischToleranz) OrElse (EyeAbstandP2 > _NearPlane + IdentischToleranz) Then

                                    IsOk = True
                                    isLineClippedatNearP1 = False
                                    isLineClippedatNearP2 = False
                                    If (EyeAbstandP1 > _NearPlane + IdentischToleranz) AndAlso (EyeAbstandP2 > _NearPlane + IdentischToleranz) Then
                                        'Alle Linien Punkte im sichtbaren Bereich
                                    Else

                                        If Math.Abs(EyeAbstandP2 - EyeAbstandP1) > IdentischToleranz Then

                                            If EyeAbstandP2 > _NearPlane + IdentischToleranz Then

                                                'Clipt erster Linienpunkt 
                                                isLineClippedatNearP1 = True
                                                ' Fraction from P1 toward P2 where depth equals
                                                ' _NearPlane: depths 0.5 and 3 with near 1 give 0.2.
                                                ClippfaktorP1P2 = (EyeAbstandP1 - _NearPlane) / (EyeAbstandP1 - EyeAbstandP2)
                                                EyeAbstandP1 = _NearPlane
                                                lu = lu + (ru - lu) * ClippfaktorP1P2
                                                lv = lv + (rv - lv) * ClippfaktorP1P2
                                                lz = lz + (rz - lz) * ClippfaktorP1P2

                                            Else

                                                'Clipt zweiter Linienpunkt 
                                                isLineClippedatNearP2 = True
                                                ' Factor measured outward from P2; it is negative
                                                ' when P2 lies behind the plane, pulling P2 toward
                                                ' P1.
                                                ClippfaktorP1P2 = (EyeAbstandP2 - _NearPlane) / (EyeAbstandP1 - EyeAbstandP2)
                                                EyeAbstandP2 = _NearPlane
                                                ru = ru + (ru - lu) * ClippfaktorP1P2
                                                rv = rv + (rv - lv) * ClippfaktorP1P2
                                                rz = rz + (rz - lz) * ClippfaktorP1P2

                                            End If

                                        End If

                                    End If

                                    'Bildschirmkoordinaten Berechnung
                                    BildP1X = (lu - EyeKoordP1) * VektorX1 + (lv - EyeKoordP2) * VektorX2 + (lz - EyeKoordP3) * VektorX3
                                    BildP1Y = (lu - EyeKoordP1) * VektorY1 + (lv - EyeKoordP2) * VektorY2 + (lz - EyeKoordP3) * VektorY3
                                    If isOrtho = True Then
                                        BildP1Y = _ScreenHeight / 2 + BildP1Y / (BezugsbreiteBP * 2 / _ScreenHeight)
                                        BildP1X = _ScreenHeight * _AspectRatio / 2 + BildP1X / (BezugsbreiteBP * 2 / _ScreenHeight)
                                    Else
                                        ' Perspective scale per endpoint: depth divided by
                                        ' _NearPlane, then multiplied by rw pixels per unit.
                                        panMod = EyeAbstandP1 / _NearPlane
                                        BildP1Y = _ScreenHeight / 2 + BildP1Y / panMod * rw
                                        BildP1X = _ScreenHeight * _AspectRatio / 2 + BildP1X / panMod * rw
                                    End If

                                    BildP2X = (ru - EyeKoordP1) * VektorX1 + (rv - EyeKoordP2) * VektorX2 + (rz - EyeKoordP3) * VektorX3
                                    BildP2Y = (ru - EyeKoordP1) * VektorY1 + (rv - EyeKoordP2) * VektorY2 + (rz - EyeKoordP3) * VektorY3
                                    If isOrtho = True Then
                                        BildP2Y = _ScreenHeight / 2 + BildP2Y / (BezugsbreiteBP * 2 / _ScreenHeight)
                                        BildP2X = _ScreenHeight * _AspectRatio / 2 + BildP2X / (BezugsbreiteBP * 2 / _ScreenHeight)
                                    Else
                                        panMod = EyeAbstandP2 / _NearPlane
                                        BildP2Y = _ScreenHeight / 2 + BildP2Y / panMod * rw
                                        BildP2X = _ScreenHeight * _AspectRatio / 2 + BildP2X / panMod * rw
                                    End If

                                Else : IsOk = False

                                End If
                            End If


                            'In der Bildschirmfeedbackliste hinzufügen
                            If IsOk Then

                                ' A clipped P2 is not a real segment end, so it is not offered for
                                ' reuse.
                                If isLineClippedatNearP2 = False Then
                                    'Variablen füllen für den Übernahmefall
                                    PreLinieIstGueltig = True
                                    DepthP2 = EyeAbstandP2
                                    prex1 = ru
                                    prey1 = rv
                                    prez1 = rz
                                    preBildX = BildP2X
                                    preBildY = BildP2Y
                                End If

                                ' Pixel Y range; segments wholly above or below the screen are
                                ' dropped, as in the full walk.
                                schMin = BildP1Y
                                schMax = BildP2Y
                                If BildP2Y < BildP1Y Then
                                    schMin = BildP2Y
                                    schMax = BildP1Y
                                End If

                                'Abdecken
                                If schMin > _ScreenHeight OrElse schMax < 0 Then IsOk = False

                                btx = BildP1X
                                bty = BildP2X
                                If BildP2X < BildP1X Then
                                    btx = BildP2X
                                    bty = BildP1X
                                End If
                                ' Pixel X range against the screen width _ScreenHeight *
                                ' _AspectRatio.
                                If btx > _ScreenHeight * _AspectRatio OrElse bty < 0 Then IsOk = False

                                If IsOk = True Then
                                    ' cf is incremented before writing, so the first accepted
                                    ' segment lands in slot _FeedbackLinesCount + 1. Writes stop
                                    ' below _FeedbackLinesDimCount - 1, and any further segments
                                    ' only set luTri.
                                    cf = cf + 1
                                    If cf < _FeedbackLinesDimCount - 1 Then
                                        _FeedbackLines(cf).p1X = BildP1X
                                        _FeedbackLines(cf).p1Y = BildP1Y
                                        _FeedbackLines(cf).p2X = BildP2X
                                        _FeedbackLines(cf).p2Y = BildP2Y
                                        ' Only endpoints and Token are written; the MinX..MaxY and
                                        ' clip flag fields of these slots keep their earlier
                                        ' contents.
                                        _FeedbackLines(cf).Token = GlDrawLineNI
                                    Else : luTri = True
                                    End If
                                End If
                            End If

Weiter:
                            'Nächste Front polylinie mit den gleichen Eigenschaften
                            GlDrawLineNI = AS_DrawEngine.glDrawLines(GlDrawLineNI).NextIndex 'NeueZeichenreihenfolge

                            ' A NextIndex below 1 ends the entity's chain.
                            If GlDrawLineNI < 1 Then GoTo weiter2
                        Next

                    End If
                End If
weiter2:

                If luTri = True Then
                    ' On overflow the array is reallocated to cf + 100000 and the entity is walked
                    ' once more.
                    _FeedbackLinesDimCount = cf + 100000
                    ReDim _FeedbackLines(_FeedbackLinesDimCount)
                    luTri = False
                Else : Exit Do
                End If

                Durchlauf += 1
                If Durchlauf = 2 Then Exit Do
            Loop

        End If

        ' When nothing overflowed, cf - _FeedbackLinesCount is the number of segments written for
        ' this entity.
        Return cf

    End Function

    ''' <summary>
    ''' Renders display list WORLD_LIST + 9 in OpenGL feedback mode and parses the returned tokens.
    ''' Pass-through markers choose the token for the following primitives. The first vertex of each
    ''' line becomes a one-vertex area in _PositionAreas, and each polygon with more than two
    ''' vertices becomes a closed area in _HitAreas. Both lists are appended to, not cleared, and
    ''' _HitMaxima is rebuilt as the union box of all _HitAreas.
    ''' </summary>
    Private Sub ZeichenkreuzFeedback()

        Dim AnzDo, index As Integer

        ' Holds 10001 floats; in GL_3D feedback every vertex is written as x, y, z in window
        ' coordinates.
        Dim Buffer(10000) As Single
        GL.glFeedbackBuffer(WORLD_LIST, GL.GL_3D, Buffer)
        ' Entering feedback mode makes GL record primitives into Buffer instead of drawing them.
        AnzDo = GL.glRenderMode(GL.GL_FEEDBACK)

        ' Everything the list draws is captured as tokens, not rasterised.
        GL.glCallList(WORLD_LIST + 9)

        ' Leaving feedback mode returns the number of values written. A negative value, which GL
        ' returns on buffer overflow, makes the parse loop below run zero times.
        AnzDo = GL.glRenderMode(GL.GL_RENDER)

        Dim x1, y1, z1, x2, y2, z2 As Double
        x1 = 0
        y1 = 0
        x2 = 0
        y2 = 0
        z1 = 0
        z2 = 0

        ' Token applied to every primitive until the next pass-through marker; it resets to 0 at
        ' each marker and stays 0 when the marker's index is out of range or names another type.
        Dim ciToken As Single = 0
        Dim AnzGon As Integer = 0
        index = 0

        Dim geo As AS_GlLine
        Dim dre As AS_GlTriangle
        Dim qu As AS_GlQuad

        Dim plys As AS_HitArea
        Dim ha As AS_Polyline
        Dim htma As AS_HitArea
        Dim hapl, hpl As AS_Polyline
        Dim i As Integer
        Dim ha2 As AS_HitArea

        ' i is advanced inside the loop past each token's payload, so the For step lands on the
        ' next token.
        For i = 0 To AnzDo

            If Buffer(i) = GL.GL_PASS_THROUGH_TOKEN Then 'Append PassThrouhToken 
                i = i + 1
                ' The pass-through value is an index into _FunktionScaledSelectEntities; it
                ' arrives as a Single and is converted to Integer on assignment.
                index = Buffer(i)
                ciToken = 0
                If index > -1 And index < _FunktionScaledSelectEntities.Count Then

                    If TypeOf _FunktionScaledSelectEntities(index) Is AS_GlLine Then
                        geo = _FunktionScaledSelectEntities(index)
                        ciToken = geo.PassThrough.Token
                    ElseIf TypeOf _FunktionScaledSelectEntities(index) Is AS_GlTriangle Then
                        dre = _FunktionScaledSelectEntities(index)
                        ciToken = dre.PassThrough.Token
                    ElseIf TypeOf _FunktionScaledSelectEntities(index) Is AS_GlQuad Then
                        qu = _FunktionScaledSelectEntities(index)
                        ciToken = qu.PassThrough.Token
                    End If

                End If

            ElseIf Buffer(i) = GL.GL_POINT_TOKEN Then 'BildP1 Point Token
                ' Point tokens are stepped over; they produce no area.
                i = i + 1
                x1 = Buffer(i)
                i = i + 1
                y1 = Buffer(i)
                i = i + 1
                z1 = Buffer(i)

            ElseIf Buffer(i) = GL.GL_LINE_TOKEN Then
                ' Line tokens carry two vertices; both are read, but only the first is stored, as
                ' a one-vertex polyline in _PositionAreas carrying the current token.
                i = i + 1
                x1 = Buffer(i)
                i = i + 1
                y1 = Buffer(i)
                i = i + 1
                z1 = Buffer(i)
                i = i + 1
                x2 = Buffer(i)
                i = i + 1
                y2 = Buffer(i)
                i = i + 1
                z2 = Buffer(i)

                hapl = New AS_Polyline

                hapl.Add(New AS_Vertex2d(x1, y1))

                plys = New AS_HitArea(hapl, ciToken)

                _PositionAreas.Add(plys)

            ElseIf Buffer(i) = GL.GL_LINE_RESET_TOKEN Then

                ' GL_LINE_RESET_TOKEN marks a segment after a stipple reset; its payload is
                ' handled exactly like GL_LINE_TOKEN.
                i = i + 1
                x1 = Buffer(i)
                i = i + 1
                y1 = Buffer(i)
                i = i + 1
                z1 = Buffer(i)
                i = i + 1
                x2 = Buffer(i)
                i = i + 1
                y2 = Buffer(i)
                i = i + 1
                z2 = Buffer(i)

                hpl = New AS_Polyline
                hpl.Add(New AS_Vertex2d(x1, y1))

                htma = New AS_HitArea(hpl, ciToken)
                _PositionAreas.Add(htma)

            ElseIf Buffer(i) = GL.GL_POLYGON_TOKEN Then
                i = i + 1
                ' A polygon token is followed by its vertex count and then that many x, y, z
                ' triples; z is read only to step past it.
                AnzGon = Buffer(i)

                ha = New AS_Polyline
                Dim j As Integer
                For j = 0 To AnzGon - 1
                    i = i + 1
                    x1 = Buffer(i)
                    i = i + 1
                    y1 = Buffer(i)
                    i = i + 1
                    z1 = Buffer(i)
                    ha.Add(New AS_Vertex2d(x1, y1))
                Next
                ' Fewer than three vertices cannot enclose an area, so such polygons are
                ' discarded; the others are closed before becoming a hit area.
                If ha.Count > 2 Then
                    ha.Close()
                    ha2 = New AS_HitArea(ha, ciToken)
                    _HitAreas.Add(ha2)
                End If
            ElseIf Buffer(i) = GL.GL_DRAW_PIXEL_TOKEN Then
            ElseIf Buffer(i) = GL.GL_COPY_PIXEL_TOKEN Then
            ElseIf Buffer(i) = GL.GL_BITMAP_TOKEN Then
            End If
        Next

        ' Reset to an empty box, which remains when there are no polygon areas.
        _HitMaxima = New AS_BoundingBox2d

        If _HitAreas.Count > 0 Then

            Dim minx, maxx, miny, maxy As Double
            minx = 0
            maxx = 0
            miny = 0
            maxy = 0

            Dim ha41 As AS_HitArea
            Dim j1 As Integer
            For j1 = 0 To _HitAreas.Count - 1
                ha41 = _HitAreas(j1)
                ' The first area seeds the bounds so the result does not include the origin; boxes
                ' X 10..20, Y 5..8 and X 15..30, Y 2..6 give X 10..30, Y 2..8.
                If j1 = 0 Then
                    minx = ha41.BoundingBox.MinX
                    maxx = ha41.BoundingBox.MaxX
                    miny = ha41.BoundingBox.MinY
                    maxy = ha41.BoundingBox.MaxY
                Else
                    minx = Math.Min(minx, ha41.BoundingBox.MinX)
                    maxx = Math.Max(maxx, ha41.BoundingBox.MaxX)
                    miny = Math.Min(miny, ha41.BoundingBox.MinY)
                    maxy = Math.Max(maxy, ha41.BoundingBox.MaxY)
                End If
            Next
            ' The constructor takes maximum X, minimum X, maximum Y, minimum Y in that order.
            _HitMaxima = New AS_BoundingBox2d(maxx, minx, maxy, miny)

        End If

    End Sub

End Class
