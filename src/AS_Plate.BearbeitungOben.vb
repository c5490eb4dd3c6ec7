' Converts one machining operation, defined in a panel's import coordinate system, into
' plate-local features for AS_Plate: drillings, rectangular pockets, saw cuts or milling lines.
' BearbeitungOben projects three reference points of a position rectangle along the import Z axis
' onto the plate plane. From them it derives a start point and two direction axes, chooses a top
' or bottom machining plane, and builds features of the requested type with offsets and repeat
' grids. Outside preview mode the features are added to the plate's collections _Bohrungen,
' _RechteckTaschen, _Saegeschnitte and _Fraesungen. In preview mode they are collected locally,
' turned into vertex data through their GetFaces methods and mapped back into import X/Y
' coordinates. GetEintauchTyp and SetEintauchTyp translate byte codes for milling entry and exit
' types to and from AS_FraesLinie.EintauchTyp.
Imports Tao.OpenGl

Partial Public Class AS_Plate
    Inherits AS_Object3D


#Region "Declarations"


#End Region

#Region "Functions"


    ''' <summary>
    ''' Returns False in three cases: the plate Z axis differs from the import Z axis and neither
    ''' the back-side case nor the non-vertical case is allowed; a reference point yields no
    ''' direction; or the first drilling has zero diameter or depth. Every other path returns True,
    ''' even when a size check skips the feature. pBearbeitungsTyp selects 0 drilling, 1 rectangular
    ''' pocket, 2 saw cut or 3 milling; other values add nothing. pPreViewData is only reallocated
    ''' when pIsPreView is set.
    ''' </summary>
    Public Function BearbeitungOben(ByRef pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, _
                                  ByRef pPositionRechteck As AS_Panel.AS_ExportRechteck, _
                                  ByVal pBearbeitungsTyp As Byte, _
                                  ByVal pNonVerticalEnabled As Boolean, _
                                  ByVal pFromBackEnabled As Boolean, _
                                  ByVal pIsPreView As Boolean, _
                                  ByRef pBearbeitung1 As AS_Panel.AS_Bearb, _
                                  ByRef pBearbeitung2 As AS_Panel.AS_Bearb, _
                                  ByRef pBearbRepeat1 As AS_Panel.AS_BearbRepeat, _
                                  ByRef pBearbRepeat2 As AS_Panel.AS_BearbRepeat, _
                                  ByRef pPreViewData() As AS_Panel.AS_ExportBisetVertex3d) As Boolean

        Dim xBeaberbeitung As AS_Panel.AS_Bearb
        Dim xBearbRepeat As AS_Panel.AS_BearbRepeat

        Dim xTiefe As Double
        Dim xOriginPlatt As AS_Point3d
        Dim xVektorZPlatt As AS_Vector3d
        Dim xRechteck3D1() As AS_Panel.AS_ExportRechteck3D
        Dim xRechteck3D2() As AS_Panel.AS_ExportRechteck3D

        Dim xEbene As AS_PlattenEbene

        Dim xOkTeste As Boolean
        Dim xSegment As Integer
        Dim xZLine As AS_Vector3d
        Dim xTestizPlatteFromBack As Boolean
        Dim xKreuzungsPunkt As AS_Point3d

        Dim xLangsVGlobal As Double
        Dim xLangsHGlobal As Double

        ' Plate-local coordinate system whose origin and X/Y/Z axes are used for projecting and
        ' for expressing points in plate coordinates; in preview mode the variable is reused for
        ' each feature's own system.
        Dim xKoordinaten As AS_Panel.AS_ExportKoordinatenSystem = Koordinaten.GetKoordinaten

        Dim xPolyline As AS_Polyline
        Dim xPolyline2 As AS_Polyline

        Dim xBohrungsListe As ArrayList
        Dim xFraeslinieListe As ArrayList
        Dim xSaegeListe As ArrayList
        Dim xRechteckTaschenListe As ArrayList

        Dim xXstart As Double
        Dim xYstart As Double
        Dim xXendeStart As Double
        Dim xYendeStart As Double

        Dim xPreView As Boolean

        Dim xX As Double
        Dim xY As Double
        Dim xXendeNeu As Double
        Dim xYendeNeu As Double
        Dim xXstartNeu As Double
        Dim xYstartNeu As Double

        Dim xVstart As Double = 0
        Dim xHstart As Double = 0

        Dim xi As Integer
        Dim xTheoVertex As AS_Point3d

        Dim xBohrung As AS_Bohrung
        Dim xID As Integer
        Dim xAnzP1 As Integer
        Dim xAnzP2 As Integer
        Dim xUebernehmen As Boolean

        Dim xRechteckTasche As AS_RechteckTasche

        Dim xL As Double
        Dim xSaegeSchnitt As AS_SaegeSchnitt
        Dim xSaegeKorrektur As AS_SaegeSchnitt.AS_Korrektur
        Dim xSenkrechtWinkel As Double

        Dim xFraesLinie As AS_FraesLinie
        Dim xL1 As Double
        Dim xBisetPolyline As AS_BisetPolyline
        Dim xKnot As AS_BisetKnot

        Dim xFaces As Integer
        Dim xTeile As Integer
        Dim xHcoord As Double
        Dim xVcoord As Double


        xX = 0
        xY = 0
        xXstart = 0
        xYstart = 0
        xXendeStart = 0
        xYendeStart = 0
        xXendeNeu = 0
        xYendeNeu = 0
        xXstartNeu = 0
        xYstartNeu = 0


        ' xZLine is the import Z axis and serves as the projection direction; xVektorZPlatt and
        ' xOriginPlatt define the plate plane that the reference points are projected onto.
        xZLine = New AS_Vector3d(pImportKoordinaten.VektorZ_X, pImportKoordinaten.VektorZ_Y, pImportKoordinaten.VektorZ_Z)
        xVektorZPlatt = New AS_Vector3d(xKoordinaten.VektorZ_X, xKoordinaten.VektorZ_Y, xKoordinaten.VektorZ_Z)
        xOriginPlatt = New AS_Point3d(xKoordinaten.Origin_X, xKoordinaten.Origin_Y, xKoordinaten.Origin_Z)

        xTestizPlatteFromBack = False 'yes=rechte Platte , no=linke Platte, für druckseite gilt nicht

        ' An identical Z axis means top side with no further checks. Collinear axes together with
        ' pFromBackEnabled mark machining from the back. Any other differing case, including
        ' collinear axes without pFromBackEnabled, is only accepted when pNonVerticalEnabled is
        ' set.
        If Not Mathe.IsVektorIdent(xZLine, xVektorZPlatt, AS_Static.IdentischToleranz) Then
            If Mathe.IsVektorInLine(xZLine, xVektorZPlatt, AS_Static.IdentischToleranz) AndAlso pFromBackEnabled Then
                xTestizPlatteFromBack = True
            ElseIf Not pNonVerticalEnabled Then
                Return False
            End If
        End If

        ' Reused as the output point of each KreuzungsPunktEbene call in the loop below.
        xKreuzungsPunkt = New AS_Point3d(0, 0, 0)

        ' Handles P0, P1 and P2 in that order; P0 must come first because the direction
        ' calculations for P1 and P2 start from the projected P0.
        For xi = 0 To 2

            If xi = 0 Then
                xVstart = pPositionRechteck.P0X
                xHstart = pPositionRechteck.P0Y
            ElseIf xi = 1 Then
                xVstart = pPositionRechteck.P1X
                xHstart = pPositionRechteck.P1Y
            ElseIf xi = 2 Then
                xVstart = pPositionRechteck.P2X
                xHstart = pPositionRechteck.P2Y
            End If

            ' Import 2D coordinates to 3D as origin + V*VektorX + H*VektorY; for example origin
            ' (0,0,0), VektorX (1,0,0), VektorY (0,1,0) and P0 (100,50) give (100,50,0).
            xTheoVertex = New AS_Point3d(pImportKoordinaten.Origin_X + xVstart * pImportKoordinaten.VektorX_X + xHstart * pImportKoordinaten.VektorY_X, _
                                         pImportKoordinaten.Origin_Y + xVstart * pImportKoordinaten.VektorX_Y + xHstart * pImportKoordinaten.VektorY_Y, _
                                         pImportKoordinaten.Origin_Z + xVstart * pImportKoordinaten.VektorX_Z + xHstart * pImportKoordinaten.VektorY_Z)

            ' The point is moved along the import Z axis onto the plate plane. The hit is
            ' expressed in plate coordinates by dot products of (hit - plate origin) with the
            ' plate X and Y axes. If no intersection is found, the import coordinates are used
            ' unchanged.
            If Mathe.KreuzungsPunktEbene(xTheoVertex, xZLine, xOriginPlatt, xVektorZPlatt, xKreuzungsPunkt) Then
                xX = (xKreuzungsPunkt.X - xKoordinaten.Origin_X) * xKoordinaten.VektorX_X + (xKreuzungsPunkt.Y - xKoordinaten.Origin_Y) * xKoordinaten.VektorX_Y + (xKreuzungsPunkt.Z - xKoordinaten.Origin_Z) * xKoordinaten.VektorX_Z
                xY = (xKreuzungsPunkt.X - xKoordinaten.Origin_X) * xKoordinaten.VektorY_X + (xKreuzungsPunkt.Y - xKoordinaten.Origin_Y) * xKoordinaten.VektorY_Y + (xKreuzungsPunkt.Z - xKoordinaten.Origin_Z) * xKoordinaten.VektorY_Z
            Else
                xX = xVstart
                xY = xHstart
            End If

            ' P0 becomes the start point. For P1, the direction start→P1 is written to
            ' xXendeNeu/xYendeNeu and P1 itself becomes the end point. For P2, the direction
            ' start→P2 goes to xXstartNeu/xYstartNeu. These two directions serve below as the V
            ' and H axes for offsets and repeat distances, and a failed VektorLaengs2d aborts with
            ' False.
            If xi = 0 Then
                xXstart = xX
                xYstart = xY
            ElseIf xi = 1 Then
                If Not Mathe.VektorLaengs2d(xXstart, xYstart, xX, xY, xXendeNeu, xYendeNeu) Then Return False
                xXendeStart = xX
                xYendeStart = xY
            ElseIf xi = 2 Then
                If Not Mathe.VektorLaengs2d(xXstart, xYstart, xX, xY, xXstartNeu, xYstartNeu) Then Return False
            End If

        Next

        ' Resets the repeat displacements and depth before the feature cases set them.
        xLangsVGlobal = 0
        xLangsHGlobal = 0
        xTiefe = 0


        xBohrungsListe = New ArrayList
        xRechteckTaschenListe = New ArrayList
        xSaegeListe = New ArrayList
        xFraeslinieListe = New ArrayList

        ' Starts with the first operation and its repeat settings; only the drilling case switches
        ' to the second pair.
        xBeaberbeitung = pBearbeitung1
        xBearbRepeat = pBearbRepeat1

        xPreView = False

        ' Milling codes 21, 31 and 41 map further down to Verrunden_Unten, Fase_Unten and
        ' Profil_Unten; xPreView marks these codes and is independent of pIsPreView.
        If pBearbeitungsTyp = 3 Then
            Dim xFraesTyp As Byte = xBeaberbeitung.FraesTyp
            If xFraesTyp = 21 Then
                xPreView = True
            ElseIf xFraesTyp = 31 Then
                xPreView = True
            ElseIf xFraesTyp = 41 Then
                xPreView = True
            End If
        End If

        xEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.VonOben, New AS_Point2d(0, 0), New AS_Vector2d(0, 0), 90) 'wird später überschrieben


        ' Wenn die Bearbeitung auf die gleiche Seite geht wie die Werkzeuge (unten),
        ' dann wird die Bearbeitungsebene invertiert.
        If (Not xPreView AndAlso xTestizPlatteFromBack) OrElse (xPreView AndAlso Not xTestizPlatteFromBack) Then
            ' The condition is an exclusive or: a bottom milling code on the front side, or any
            ' other case from the back, switches to the VonUnten plane. The Y values of start, end
            ' and both directions are negated together so that positions and axes stay consistent
            ' in the mirrored plane; start (100,50) becomes (100,-50) and direction (0,1) becomes
            ' (0,-1).
            xEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.VonUnten, New AS_Point2d(0, 0), New AS_Vector2d(0, 0), 90)

            xYstart = -xYstart
            xYendeStart = -xYendeStart
            xYstartNeu = -xYstartNeu
            xYendeNeu = -xYendeNeu
        End If

        ' Outputs of InitPointInside, cleared before the call.
        xRechteck3D1 = Nothing
        xRechteck3D2 = Nothing
        xSegment = 0
        xPolyline = Nothing
        xPolyline2 = Nothing

        ' InitPointInside fills the outline data later passed to IsInside. Its result decides
        ' whether drillings are filtered at all: when it returns False, every drilling is
        ' accepted.
        xOkTeste = InitPointInside(xRechteck3D1, xRechteck3D2, xSegment, xPolyline, xPolyline2)


        Select Case pBearbeitungsTyp
            Case 0 'Bohrungen
                xBohrung = Nothing
                ' Runs twice. Pass 0 uses pBearbeitung1/pBearbRepeat1, and pass 1 uses
                ' pBearbeitung2/pBearbRepeat2, which are swapped in at the end of pass 0.
                For xID = 0 To 1
                    ' Through drillings use _Staerke, the full plate thickness, instead of Depth.
                    xTiefe = xBeaberbeitung.Depth
                    If xBeaberbeitung.IsDrillThrough Then
                        xTiefe = _Staerke
                    End If
                    ' A zero diameter or depth on the first operation rejects the whole call; on
                    ' the second it only ends the loop, so the first operation's drillings remain.
                    If xBeaberbeitung.Diameter < AS_Static.IdentischToleranz OrElse xTiefe < AS_Static.IdentischToleranz Then
                        If xID = 0 Then
                            Return False
                        End If
                        Exit For
                    End If

                    'den Versatz hinzufügen
                    If xID = 0 Then
                        ' OffsetX moves along the V direction and OffsetY along the H direction.
                        ' Both branches are the same, and pass 1 adds its offset to the start
                        ' already shifted in pass 0. Example: start (100,50), V (1,0), H (0,1),
                        ' OffsetX 10 and OffsetY 5 give (110,55).
                        xXstart = xXstart + xBeaberbeitung.OffsetX * xXendeNeu + xBeaberbeitung.OffsetY * xXstartNeu
                        xYstart = xYstart + xBeaberbeitung.OffsetX * xYendeNeu + xBeaberbeitung.OffsetY * xYstartNeu
                    Else
                        xXstart = xXstart + xBeaberbeitung.OffsetX * xXendeNeu + xBeaberbeitung.OffsetY * xXstartNeu
                        xYstart = xYstart + xBeaberbeitung.OffsetX * xYendeNeu + xBeaberbeitung.OffsetY * xYstartNeu
                    End If

                    'Anzahl Wiederholungen berücksichtigen
                    For xAnzP1 = 0 To Math.Max(xBearbRepeat.RepeatX, 0)
                        ' Both repeat loops are inclusive and clamp negative counts to 0. RepeatX
                        ' 2 with DistanceX 32 gives V displacements 0, 32 and 64, while RepeatX -1
                        ' gives a single position.
                        xLangsVGlobal = xAnzP1 * xBearbRepeat.DistanceX
                        For xAnzP2 = 0 To Math.Max(xBearbRepeat.RepeatY, 0)
                            xLangsHGlobal = xAnzP2 * xBearbRepeat.DistanceY

                            ' Drilling placed at start + V*displacementV + H*displacementH in the
                            ' chosen plane, with a fixed direction of (1,0).
                            xBohrung = New AS_Bohrung( _
                                    New AS_Point2d(xXstart + xLangsVGlobal * xXendeNeu + xLangsHGlobal * xXstartNeu, xYstart + xLangsVGlobal * xYendeNeu + xLangsHGlobal * xYstartNeu), _
                                    New AS_Vector2d(1, 0), _
                                    xBeaberbeitung.Diameter, xTiefe, 0, xBeaberbeitung.IsDrillThrough, xEbene, xBeaberbeitung.Priority)

                            ' A drilling is kept when the outline test is unavailable or when
                            ' IsInside confirms it.
                            xUebernehmen = False
                            If xOkTeste AndAlso Not IsInside(xBohrung, xRechteck3D1, xRechteck3D2, xSegment, xPolyline, xPolyline2) Then
                                'nicht übernehmen
                            Else
                                xUebernehmen = True
                            End If


                            ' In preview every drilling, kept or not, goes into the local list;
                            ' otherwise only kept drillings reach _Bohrungen.
                            If pIsPreView Then
                                xBohrungsListe.Add(xBohrung)
                            ElseIf xUebernehmen Then
                                _Bohrungen.Add(xBohrung)
                            End If

                            ' A second drilling at the same spot is added only for a kept drilling
                            ' whose Diameter2 and Depth2 exceed the tolerance. It is never a
                            ' through drilling and always uses Depth2.
                            If xUebernehmen AndAlso xBeaberbeitung.Diameter2 > AS_Static.IdentischToleranz AndAlso xBeaberbeitung.Depth2 > AS_Static.IdentischToleranz Then
                                xBohrung = New AS_Bohrung( _
                                        New AS_Point2d(xXstart + xLangsVGlobal * xXendeNeu + xLangsHGlobal * xXstartNeu, xYstart + xLangsVGlobal * xYendeNeu + xLangsHGlobal * xYstartNeu), _
                                        New AS_Vector2d(1, 0), _
                                        xBeaberbeitung.Diameter2, xBeaberbeitung.Depth2, 0, False, xEbene, xBeaberbeitung.Priority)

                                If pIsPreView Then
                                    xBohrungsListe.Add(xBohrung)
                                Else
                                    _Bohrungen.Add(xBohrung)
                                End If
                            End If

                        Next
                    Next

                    ' Switches to the second operation for pass 1.
                    xBeaberbeitung = pBearbeitung2
                    xBearbRepeat = pBearbRepeat2

                Next

            Case 1 'Rechteck Taschen
                xRechteckTasche = Nothing
                ' Pockets use only the first operation, and no inside test is made.
                xTiefe = xBeaberbeitung.Depth
                If xBeaberbeitung.IsDrillThrough Then
                    xTiefe = _Staerke
                End If

                ' Length, width and depth must all exceed the tolerance; otherwise nothing is
                ' added and the call still returns True.
                If xBeaberbeitung.Length > AS_Static.IdentischToleranz AndAlso xBeaberbeitung.Width > AS_Static.IdentischToleranz AndAlso xTiefe > AS_Static.IdentischToleranz Then

                    'den Versatz hinzufügen
                    xXstart = xXstart + xBeaberbeitung.OffsetX * xXendeNeu + xBeaberbeitung.OffsetY * xXstartNeu
                    xYstart = xYstart + xBeaberbeitung.OffsetX * xYendeNeu + xBeaberbeitung.OffsetY * xYstartNeu

                    For xAnzP1 = 0 To Math.Max(xBearbRepeat.RepeatX, 0)

                        ' With IsAtEcke the reference point is a corner. Because the pocket is
                        ' built around its centre (Korrektur.Middle), half the length is added
                        ' along V and half the width along H. Length 40 and Width 20 shift the
                        ' centre by 20 along V and 10 along H.
                        If xBeaberbeitung.IsAtEcke Then
                            xLangsVGlobal = xAnzP1 * xBearbRepeat.DistanceX + xBeaberbeitung.Length / 2
                        Else
                            xLangsVGlobal = xAnzP1 * xBearbRepeat.DistanceX
                        End If

                        For xAnzP2 = 0 To Math.Max(xBearbRepeat.RepeatY, 0)

                            If xBeaberbeitung.IsAtEcke Then
                                xLangsHGlobal = xAnzP2 * xBearbRepeat.DistanceY + xBeaberbeitung.Width / 2
                            Else
                                xLangsHGlobal = xAnzP2 * xBearbRepeat.DistanceY
                            End If

                            ' The pocket is oriented along the V direction (xXendeNeu, xYendeNeu)
                            ' with angle 90.
                            xRechteckTasche = _
                                New AS_RechteckTasche( _
                                    New AS_Point2d(xXstart + xLangsVGlobal * xXendeNeu + xLangsHGlobal * xXstartNeu, xYstart + xLangsVGlobal * xYendeNeu + xLangsHGlobal * xYstartNeu), _
                                    New AS_Vector2d(xXendeNeu, xYendeNeu), _
                                    xBeaberbeitung.Length, xBeaberbeitung.Width, xTiefe, 90, xBeaberbeitung.IsDrillThrough, xEbene, AS_RechteckTasche.AS_Korrektur.Middle, xBeaberbeitung.Priority)

                            If pIsPreView Then
                                xRechteckTaschenListe.Add(xRechteckTasche)
                            Else
                                _RechteckTaschen.Add(xRechteckTasche)
                            End If

                        Next

                    Next

                End If

            Case 2 'Sägeschnitt
                xSaegeSchnitt = Nothing
                ' Saw cuts run from the projected P0 to the projected P1; offsets and repeats are
                ' not applied in this case.
                xTiefe = xBeaberbeitung.Depth
                If xBeaberbeitung.IsDrillThrough Then
                    xTiefe = _Staerke
                End If
                xL = Mathe.Distance(xXstart, xYstart, xXendeStart, xYendeStart)
                ' Width only has to be greater than minus the tolerance, so zero width passes,
                ' while cut length and depth must exceed the tolerance.
                If xL > AS_Static.IdentischToleranz AndAlso xBeaberbeitung.Width > -AS_Static.IdentischToleranz AndAlso xTiefe > AS_Static.IdentischToleranz Then
                    ' TransformBy receives the V direction rotated left, (-y, x), as its axis and
                    ' the H direction as its point. A positive result selects Left correction;
                    ' zero or negative selects Right.
                    xSenkrechtWinkel = Mathe.TransformBy(0, 0, -xYendeNeu, xXendeNeu, xXstartNeu, xYstartNeu)
                    xSaegeKorrektur = AS_SaegeSchnitt.AS_Korrektur.Right
                    If xSenkrechtWinkel > 0 Then xSaegeKorrektur = AS_SaegeSchnitt.AS_Korrektur.Left
                    ' Tilt angle is 90 plus Neigung, and the end type is always ObenBuendig.
                    xSaegeSchnitt = _
                        New AS_SaegeSchnitt( _
                            New AS_Point2d(xXstart, xYstart), _
                            New AS_Point2d(xXendeStart, xYendeStart), _
                            xTiefe, xBeaberbeitung.Width, 90 + xBeaberbeitung.Neigung, xEbene, AS_SaegeSchnitt.AS_SaegeEndTyp.ObenBuendig, False, xSaegeKorrektur, xBeaberbeitung.Priority)
                    If pIsPreView Then
                        xSaegeListe.Add(xSaegeSchnitt)
                    Else
                        _Saegeschnitte.Add(xSaegeSchnitt)
                    End If
                End If


            Case 3 'Fräsung

                xFraesLinie = Nothing
                xTiefe = xBeaberbeitung.Depth
                If xBeaberbeitung.IsDrillThrough Then
                    xTiefe = _Staerke
                End If
                ' Milling also runs from the projected P0 to P1, but unlike the saw cut its width
                ' must be strictly positive.
                xL1 = Mathe.Distance(xXstart, xYstart, xXendeStart, xYendeStart)
                If xL1 > AS_Static.IdentischToleranz AndAlso xBeaberbeitung.Width > AS_Static.IdentischToleranz AndAlso xTiefe > AS_Static.IdentischToleranz Then
                    ' Same side selection as for the saw cut: positive gives Left, otherwise
                    ' Right.
                    Dim xSenkrechtwinkel2 As Double = Mathe.TransformBy(0, 0, -xYendeNeu, xXendeNeu, xXstartNeu, xYstartNeu)

                    Dim xFraesKorrektur As AS_FraesLinie.AS_Korrektur
                    xFraesKorrektur = AS_FraesLinie.AS_Korrektur.Right
                    If xSenkrechtwinkel2 > 0 Then xFraesKorrektur = AS_FraesLinie.AS_Korrektur.Left

                    ' The line is described relative to its midpoint. Start (0,0) and end (100,0)
                    ' give the midpoint (50,0). The direction is built from Mathe.Cos and
                    ' Mathe.Sin of the start→end angle, and xH and xV are TransformBy values of
                    ' start and end against midpoint and direction.
                    Dim xStartPoint As AS_Point2d = New AS_Point2d((xXstart + xXendeStart) / 2, (xYstart + xYendeStart) / 2)
                    Dim xangle As Double = Mathe.GetAngle(xXstart, xYstart, xXendeStart, xYendeStart)
                    Dim xVektorzpoint As AS_Vector2d = New AS_Vector2d(Mathe.Cos(xangle), Mathe.Sin(xangle))
                    Dim xH As Double = Mathe.TransformBy(xStartPoint.X, xStartPoint.Y, xVektorzpoint.X, xVektorzpoint.Y, xXstart, xYstart)
                    Dim xV As Double = Mathe.TransformBy(xStartPoint.X, xStartPoint.Y, xVektorzpoint.X, xVektorzpoint.Y, xXendeStart, xYendeStart)

                    ' Two Knick_Point knots at xH and xV form a straight two-point path, which
                    ' Createpolyline builds with both flags False.
                    xBisetPolyline = New AS_BisetPolyline()
                    xKnot = New AS_BisetKnot(xH, 0, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                    xBisetPolyline.Add(xKnot, False)
                    xKnot = New AS_BisetKnot(xV, 0, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                    xBisetPolyline.Add(xKnot, False)

                    xBisetPolyline.Createpolyline(False, False)

                    ' Byte code to milling type: 0 Schrupper, 1 Schlichter, 20/21 Verrunden
                    ' top/bottom, 30/31 Fase top/bottom, 40/41 Profil top/bottom; any other code
                    ' stays Schrupper.
                    Dim xFraesTyp As AS_FraesLinie.AS_FraeslineType = AS_FraesLinie.AS_FraeslineType.Schrupper
                    Select Case xBeaberbeitung.FraesTyp
                        Case 0
                            xFraesTyp = AS_FraesLinie.AS_FraeslineType.Schrupper
                        Case 1
                            xFraesTyp = AS_FraesLinie.AS_FraeslineType.Schlichter
                        Case 20
                            xFraesTyp = AS_FraesLinie.AS_FraeslineType.Verrunden_Oben
                        Case 21
                            xFraesTyp = AS_FraesLinie.AS_FraeslineType.Verrunden_Unten
                        Case 30
                            xFraesTyp = AS_FraesLinie.AS_FraeslineType.Fase_Oben
                        Case 31
                            xFraesTyp = AS_FraesLinie.AS_FraeslineType.Fase_Unten
                        Case 40
                            xFraesTyp = AS_FraesLinie.AS_FraeslineType.Profil_Oben
                        Case 41
                            xFraesTyp = AS_FraesLinie.AS_FraeslineType.Profil_Unten
                    End Select
                    ' Radius is Diameter/2. Depth2 is passed twice, followed by Diameter2, Width
                    ' and Length. Entry and exit byte codes go through GetEintauchTyp, and the
                    ' midpoint is the last argument.
                    xFraesLinie = New AS_FraesLinie( _
                       xBisetPolyline, xBeaberbeitung.Width, xVektorzpoint, xTiefe, 0, xEbene, xFraesKorrektur, _
                       xBeaberbeitung.Diameter / 2, xBeaberbeitung.Depth2, xBeaberbeitung.Depth2, xBeaberbeitung.Diameter2, xBeaberbeitung.Width, xBeaberbeitung.Length, _
                       xFraesTyp, xBeaberbeitung.OffsetX, xBeaberbeitung.OffsetY, xBeaberbeitung.ToolIndex, False, _
                       GetEintauchTyp(xBeaberbeitung.FraesEinfahrTyp), GetEintauchTyp(xBeaberbeitung.FraesAusfahrTyp), xBeaberbeitung.Priority, xStartPoint)


                    If pIsPreView Then
                        xFraeslinieListe.Add(xFraesLinie)
                    Else
                        _Fraesungen.Add(xFraesLinie)
                    End If
                End If
        End Select

        ' In preview, the collected features become vertex data in pPreViewData instead of being
        ' stored on the plate.
        If pIsPreView Then


            ' xTeile starts at -1 and is handed to each GetFaces call. The conversion loop below
            ' covers indices 0 through its final value, so at -1 nothing is converted.
            xFaces = 0
            xTeile = -1
            Select Case pBearbeitungsTyp
                Case 0
                    xBohrung = Nothing
                    For xID = 0 To xBohrungsListe.Count - 1
                        xBohrung = xBohrungsListe(xID)
                        ' Each drilling reserves FacesCount + 4 entries. ReDim takes an upper
                        ' bound, so the array holds xFaces + 1 entries; two drillings with 16
                        ' faces give xFaces 40 and 41 entries.
                        xFaces = xFaces + (xBohrung.FacesCount + 1 + 3)
                    Next
                    ReDim pPreViewData(xFaces)
                    For xID = 0 To xBohrungsListe.Count - 1
                        xBohrung = xBohrungsListe(xID)
                        ' Each feature is rendered in its own coordinate system. GetFaces receives
                        ' 60, the list index and _Staerke, the thickness also used above as the
                        ' through depth.
                        xKoordinaten = GetKoordinatenBohrung(xBohrung)
                        xBohrung.GetFaces(xTeile, 60, xID, xKoordinaten, _Staerke, pPreViewData, True)
                    Next
                Case 1
                    xRechteckTasche = Nothing
                    For xID = 0 To xRechteckTaschenListe.Count - 1
                        xRechteckTasche = xRechteckTaschenListe(xID)
                        ' Each pocket reserves 5 entries, so three pockets give ReDim(15) and 16
                        ' entries.
                        xFaces = xFaces + 5
                    Next
                    ReDim pPreViewData(xFaces)
                    For xID = 0 To xRechteckTaschenListe.Count - 1
                        xRechteckTasche = xRechteckTaschenListe(xID)
                        xKoordinaten = GetKoordinatenRechteckTasche(xRechteckTasche)
                        xRechteckTasche.GetFaces(xTeile, 60, xID, xKoordinaten, _Staerke, pPreViewData, True)
                    Next
                Case 2
                    xSaegeSchnitt = Nothing
                    For xID = 0 To xSaegeListe.Count - 1
                        xSaegeSchnitt = xSaegeListe(xID)
                        ' Each saw cut also reserves 5 entries.
                        xFaces = xFaces + 5
                    Next
                    ReDim pPreViewData(xFaces)
                    For xID = 0 To xSaegeListe.Count - 1
                        xSaegeSchnitt = xSaegeListe(xID)
                        xKoordinaten = GetKoordinatenSaegeschnitt(xSaegeSchnitt)
                        xSaegeSchnitt.GetFaces(xTeile, 60, xID, xKoordinaten, _Staerke, pPreViewData, True)
                    Next

                Case 3
                    xFraesLinie = Nothing
                    For xID = 0 To xFraeslinieListe.Count - 1
                        xFraesLinie = xFraeslinieListe(xID)
                        ' Each milling line reserves its polyline Count plus 9; a polyline with
                        ' Count 2 reserves 11.
                        xFaces = xFaces + (xFraesLinie.Polyline.Count + 1 + 8)
                    Next
                    ReDim pPreViewData(xFaces)
                    For xID = 0 To xFraeslinieListe.Count - 1
                        xFraesLinie = xFraeslinieListe(xID)
                        xKoordinaten = GetKoordinatenFraesung(xFraesLinie)
                        ' For milling, GetFaces takes pPreViewData before _Staerke, the reverse of
                        ' the other feature types.
                        xFraesLinie.GetFaces(xTeile, 60, xID, xKoordinaten, pPreViewData, _Staerke, True)
                    Next

            End Select

            ' in den übergeordneten ImportKoordinaten umrechnen...
            For xID = 0 To xTeile
                ' Maps each vertex back to the import system. Dot products of (point - import
                ' origin) with the import X and Y axes give H and V, stored as Single, and Z is
                ' left unchanged. With origin (10,0,0), X (1,0,0) and Y (0,1,0), the point
                ' (110,50,0) becomes X 100, Y 50.
                xHcoord = (pPreViewData(xID).X - pImportKoordinaten.Origin_X) * pImportKoordinaten.VektorX_X _
                        + (pPreViewData(xID).Y - pImportKoordinaten.Origin_Y) * pImportKoordinaten.VektorX_Y _
                        + (pPreViewData(xID).Z - pImportKoordinaten.Origin_Z) * pImportKoordinaten.VektorX_Z
                xVcoord = (pPreViewData(xID).X - pImportKoordinaten.Origin_X) * pImportKoordinaten.VektorY_X _
                        + (pPreViewData(xID).Y - pImportKoordinaten.Origin_Y) * pImportKoordinaten.VektorY_Y _
                        + (pPreViewData(xID).Z - pImportKoordinaten.Origin_Z) * pImportKoordinaten.VektorY_Z
                pPreViewData(xID).X = CSng(xHcoord)
                pPreViewData(xID).Y = CSng(xVcoord)
                ' The same conversion for the lower vertex UntenX/UntenY/UntenZ.
                xHcoord = (pPreViewData(xID).UntenX - pImportKoordinaten.Origin_X) * pImportKoordinaten.VektorX_X _
                        + (pPreViewData(xID).UntenY - pImportKoordinaten.Origin_Y) * pImportKoordinaten.VektorX_Y _
                        + (pPreViewData(xID).UntenZ - pImportKoordinaten.Origin_Z) * pImportKoordinaten.VektorX_Z
                xVcoord = (pPreViewData(xID).UntenX - pImportKoordinaten.Origin_X) * pImportKoordinaten.VektorY_X _
                        + (pPreViewData(xID).UntenY - pImportKoordinaten.Origin_Y) * pImportKoordinaten.VektorY_Y _
                        + (pPreViewData(xID).UntenZ - pImportKoordinaten.Origin_Z) * pImportKoordinaten.VektorY_Z
                pPreViewData(xID).UntenX = CSng(xHcoord)
                pPreViewData(xID).UntenY = CSng(xVcoord)
            Next
        End If

        Return True


    End Function



    ''' <summary>
    ''' Byte code to entry/exit type: 0 Tangente, 1 ViertelKreis, 2 Senkrecht; any other value falls
    ''' back to Senkrecht.
    ''' </summary>
    Private Function GetEintauchTyp(ByVal pEintauchTyp As Byte) As AS_FraesLinie.EintauchTyp

        GetEintauchTyp = AS_FraesLinie.EintauchTyp.Senkrecht
        Select Case pEintauchTyp
            Case 0 '0 = Tangente
                GetEintauchTyp = AS_FraesLinie.EintauchTyp.Tangente
            Case 1 '1 = ViertelKreis
                GetEintauchTyp = AS_FraesLinie.EintauchTyp.ViertelKreis
            Case 2 '2 = Senkrecht
                GetEintauchTyp = AS_FraesLinie.EintauchTyp.Senkrecht
        End Select
    End Function

    ''' <summary>
    ''' Inverse of GetEintauchTyp for the three listed types; any other enum value gives 0. Code 5
    ''' read by GetEintauchTyp becomes Senkrecht and is written back as 2.
    ''' </summary>
    Private Function SetEintauchTyp(ByVal pEintauchTyp As AS_FraesLinie.EintauchTyp) As Byte
        SetEintauchTyp = 0
        Select Case pEintauchTyp
            Case AS_FraesLinie.EintauchTyp.Tangente
                SetEintauchTyp = 0 '0 = Tangente
            Case AS_FraesLinie.EintauchTyp.ViertelKreis
                SetEintauchTyp = 1 '1 = ViertelKreis
            Case AS_FraesLinie.EintauchTyp.Senkrecht
                SetEintauchTyp = 2 '2 = Senkrecht
        End Select
    End Function


#End Region

End Class
