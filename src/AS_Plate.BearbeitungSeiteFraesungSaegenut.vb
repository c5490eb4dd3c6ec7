' Two private members of the partial AS_Plate class turn a side-face machining request into saw
' grooves (AS_SaegeSchnitt) or milling lines (AS_FraesLinie) placed on selected outline edges of
' the plate. Both follow the same path. They resolve the cut's length and depth, then take each
' selected edge index and fetch its knot from _Umriss. From that knot they work out the Z height
' and the correction side, find the cut's center distance along the edge, and build a side plane
' and the cut at that point. When a counterpart is requested, CreateGegenBearbeitung runs first,
' and the plate's own cut is only added if it succeeds. In preview mode, results go to the
' caller's list instead of _Saegeschnitte or _Fraesungen.
Imports System.Math
Imports System.Collections


Partial Public Class AS_Plate
    Inherits AS_Object3D


    ''' <summary>
    ''' Builds saw grooves on the edges whose indices are in selectedLines; selectedLinesIsInvers is
    ''' read at the same position, so both lists must be the same length. tranformX/Y is the picked
    ''' point, and tranformX2/Y2 is a second point used only in click mode. It returns False only
    ''' when length or depth is below tolerance at the start; otherwise it returns True, even if no
    ''' groove was added.
    ''' </summary>
    Private Function BearbeitungSeiteSaegenut(ByVal selectedLines As Collections.ArrayList, ByVal selectedLinesIsInvers As Collections.ArrayList, _
                                ByVal tranformX As Double, ByVal tranformY As Double, ByVal tranformX2 As Double, ByVal tranformY2 As Double, _
                                ByRef pBearbeitung As AS_Panel.AS_Bearb, ByRef pBearbeitungGegen As AS_Panel.AS_Bearb, ByRef pBearbeitungOben As AS_Panel.AS_Bearb, ByRef pBearbeitungUnten As AS_Panel.AS_Bearb, ByVal pModelSpace As AS_ModelSpace, ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, ByRef gegenplattenIDs As Collections.ArrayList, ByVal pIsPreView As Boolean, ByRef preViewSaegenuten As Collections.ArrayList)


        Dim bearbWidth As Double = pBearbeitung.Width
        Dim depth As Double = pBearbeitung.Depth
        Dim lange As Double = pBearbeitung.Length
        ' A width that was never set is passed on as zero, not as whatever value the field holds.
        If Not pBearbeitung.IsWidthSet Then bearbWidth = 0
        ' In click single mode, missing dimensions are filled in: depth becomes the distance
        ' between the side's two points, and length comes from OffsetX.
        If pBearbeitung.IsInAnklickEinzelModus Then
            If depth < AS_Static.IdentischToleranz Then depth = Mathe.Distance(pBearbSeite.X, pBearbSeite.Y, pBearbSeite.X2, pBearbSeite.Y2)
            If lange < AS_Static.IdentischToleranz Then lange = pBearbeitung.OffsetX
        End If

        ' A saw groove needs both length and depth; width may stay zero.
        If lange < AS_Static.IdentischToleranz OrElse depth < AS_Static.IdentischToleranz Then
            Return False
        End If

        Dim faceEndPunktX As Double = 0
        Dim faceEndPunktY As Double = 0
        Dim faceMitrePointX As Double = 0
        Dim faceMitrePointY As Double = 0
        Dim faceStartPunktX As Double = 0
        Dim faceStartPunktY As Double = 0
        Dim borderIndex As Integer = 0
        Dim index1 As Integer = 0
        Dim nvX As Double = 0
        Dim nvY As Double = 0
        Dim nvCenterX As Double = 0
        Dim nvCenterY As Double = 0
        Dim pSaeGeSchnitt As AS_SaegeSchnitt = Nothing
        Dim pZFaktor As Double = 0
        Dim distanceOnUmriss As Double = 0
        Dim replaceIt As Boolean = False
        Dim invert As Boolean = False

        Dim xOfsset As Double = 0
        Dim yOfsset As Double = 0

        Dim distanceOnUmrissFromStart As Double = 0
        ' Minimum overlap between cut and edge used in the range checks below. A center is
        ' accepted only in (-L/2 + m, edgeLength + L/2 - m). For example, with L = 100, m = 10 and
        ' an edge of 500, the center must lie between -40 and 540, so at least 10 of the cut stays
        ' on the edge.
        Dim midOfset As Double = AS_Static.MinTaschenLengthAtEcke
        Dim fromStart As Boolean = False
        Dim lineIndex As Integer = 0
        For index1 = 0 To selectedLines.Count - 1
            ' fromStart is set True on every pass, so the block below runs for every selected
            ' edge.
            fromStart = True
            If fromStart Then
                lineIndex = selectedLines(index1)
                invert = selectedLinesIsInvers(index1)
                ' An edge is skipped without notice when its knot or the following knot is
                ' missing.
                Dim knot As AS_BisetKnot = _Umriss.Knot(lineIndex)
                Dim knotNext As AS_BisetKnot = _Umriss.KnotNext(lineIndex)

                If knot IsNot Nothing AndAlso knotNext IsNot Nothing Then
                    ' The knot's nv vector is the step direction along the edge: a point at
                    ' distance d is knot + d*nv.
                    nvX = knot.nvX
                    nvY = knot.nvY

                    ' By default the groove sits at half the plate thickness, and the correction
                    ' stays Middle.
                    pZFaktor = _Staerke / 2

                    Dim saegeSchnittKorr As AS_SaegeSchnitt.AS_Korrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                    ' When not centered, Z is OffsetZ measured from the top, or mirrored when
                    ' FromBottom is set. For example, thickness 19 and OffsetZ 5 from bottom give
                    ' 14. Correction codes 0/1/2 map to Middle/Right/Left, and any other code
                    ' keeps Middle.
                    If Not pBearbSeite.IsMitteZ Then
                        pZFaktor = pBearbSeite.OffsetZ
                        If pBearbeitung.FromBottom Then pZFaktor = _Staerke - pBearbSeite.OffsetZ

                        Select Case pBearbeitung.KorrekturTyp
                            Case 0
                                saegeSchnittKorr = AS_SaegeSchnitt.AS_Korrektur.Middle
                            Case 1
                                saegeSchnittKorr = AS_SaegeSchnitt.AS_Korrektur.Right
                            Case 2
                                saegeSchnittKorr = AS_SaegeSchnitt.AS_Korrektur.Left
                        End Select

                    End If


                    distanceOnUmriss = knot.Laenge
                    xOfsset = 0
                    yOfsset = 0
                    ' Holds the center distances along the edge; every branch below adds at most
                    ' one entry.
                    Dim saegeMittelPunkte As New Collections.ArrayList

                    If pBearbSeite.IsEinzelBearbeitung Then
                        If pBearbeitung.IsInAnklickEinzelModus Then
                            distanceOnUmrissFromStart = 0
                            saegeMittelPunkte.Add(distanceOnUmrissFromStart)
                            ' In click mode, the edge direction is replaced by the direction
                            ' between the two picked points, turned a quarter turn as (y, -x).
                            Mathe.VektorLaengs2d(tranformX, tranformY, tranformX2, tranformY2, nvCenterX, nvCenterY)
                            nvX = nvCenterY
                            nvY = -nvCenterX
                        Else
                            ' The picked point must lie on this edge within tolerance; otherwise
                            ' this edge gets no groove.
                            Dim abst As Double = Mathe.DistancePointToLine(knot.X, knot.Y, knot.nvX, knot.nvY, knot.Laenge, tranformX, tranformY)
                            If abst < AS_Static.IdentischToleranz Then
                                ' Position of the picked point along the edge, measured from the
                                ' knot.
                                distanceOnUmrissFromStart = Mathe.TransformBy(knot.X, knot.Y, knot.nvX, knot.nvY, tranformX, tranformY)
                                ' AbEckStart/AbEckEnd treat the picked distance as the cut's start
                                ' or end rather than its center. For example, distance 30 with
                                ' length 100 gives center 80 (start) or -20 (end).
                                Select Case pBearbSeite.DistanceType
                                    Case AS_Zuweisung.DistanceTyp.AbEckStart
                                        distanceOnUmrissFromStart = distanceOnUmrissFromStart + pBearbeitung.Length / 2
                                    Case AS_Zuweisung.DistanceTyp.AbEckEnd
                                        distanceOnUmrissFromStart = distanceOnUmrissFromStart - pBearbeitung.Length / 2
                                End Select
                                If distanceOnUmrissFromStart > -pBearbeitung.Length / 2 + midOfset AndAlso distanceOnUmrissFromStart < distanceOnUmriss + pBearbeitung.Length / 2 - midOfset Then
                                    saegeMittelPunkte.Add(distanceOnUmrissFromStart)
                                End If
                            End If
                        End If
                        ' Single positions are already measured from the knot, so the edge's
                        ' invert flag must not flip them again.
                        invert = False
                    Else
                        If pBearbSeite.IsfixedLength Then
                            If pBearbSeite.FromEnd Then
                                ' Measured back from the edge end: edge 600 with EndDistance 150
                                ' puts the center at 450.
                                distanceOnUmrissFromStart = distanceOnUmriss - pBearbSeite.EndDistance
                            Else
                                distanceOnUmrissFromStart = pBearbSeite.StartDistance
                            End If
                            ' Fixed mode always uses the configured length, replacing any
                            ' click-mode fallback.
                            lange = pBearbeitung.Length
                            If distanceOnUmrissFromStart > -pBearbeitung.Length / 2 + midOfset AndAlso distanceOnUmrissFromStart < distanceOnUmriss + pBearbeitung.Length / 2 - midOfset Then
                                saegeMittelPunkte.Add(distanceOnUmrissFromStart)
                            End If
                        Else
                            ' Distributed mode fills the edge between both offsets and centers the
                            ' cut there. For example, edge 600, StartOffset 50 and EndOffset 30
                            ' give length 520 and center 50 + 260 = 310. Spans not above
                            ' MinTaschenLength get no cut.
                            lange = distanceOnUmriss - pBearbSeite.EndOffset - pBearbSeite.StartOffset
                            If lange > AS_Static.MinTaschenLength Then
                                distanceOnUmrissFromStart = pBearbSeite.StartOffset + lange / 2
                                If distanceOnUmrissFromStart > -pBearbeitung.Length / 2 + midOfset AndAlso distanceOnUmrissFromStart < distanceOnUmriss + pBearbeitung.Length / 2 - midOfset Then
                                    saegeMittelPunkte.Add(distanceOnUmrissFromStart)
                                End If
                            End If
                        End If
                    End If

                    Dim myIndex As Integer = 0
                    For myIndex = 0 To saegeMittelPunkte.Count - 1
                        If pBearbeitung.IsInAnklickEinzelModus Then
                            ' In click mode the picked point is used directly as the cut center.
                            faceMitrePointX = tranformX
                            faceMitrePointY = tranformY
                        Else
                            faceEndPunktX = saegeMittelPunkte(myIndex)
                            ' Inverted edges measure from the far end: edge 600 with center 150
                            ' becomes 450.
                            If invert Then faceEndPunktX = distanceOnUmriss - saegeMittelPunkte(myIndex)

                            faceMitrePointX = knot.X + (faceEndPunktX * nvX)
                            faceMitrePointY = knot.Y + (faceEndPunktX * nvY)

                        End If

                        ' The side plane passes through the cut center, with a direction
                        ' perpendicular to the edge.
                        Dim pEbene As New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(faceMitrePointX, faceMitrePointY), New AS_Vector2d(-nvY, nvX), 90)
                        If lange > AS_Static.IdentischToleranz AndAlso depth > AS_Static.IdentischToleranz Then
                            ' The groove runs symmetrically from -lange/2 to lange/2 along the
                            ' plane at height -pZFaktor. This first object serves as the reference
                            ' for the counterpart's coordinate system.
                            pSaeGeSchnitt = New AS_SaegeSchnitt(New AS_Point2d(-lange / 2, -pZFaktor), New AS_Point2d(lange / 2, -pZFaktor), depth, bearbWidth, 0, pEbene, AS_SaegeSchnitt.AS_SaegeEndTyp.ObenBuendig, False, saegeSchnittKorr, pBearbeitung.Priority)

                            Dim drehenNutSeite As Boolean = True
                            Dim gegenPlanteId As Double = 0.0
                            Dim gegenPlannteZOffset As Double = 0.0
                            Dim gegenPlanteTaschenlenge As Double = 0.0

                            ' With a counterpart, the plate's own groove is held back unless the
                            ' counterpart is created.
                            If pBearbSeite.IsWithGegenstueck Then
                                drehenNutSeite = False

                                Dim exportOhneMidPointsEins As AS_Point3d = Nothing
                                ' Returns the counterpart origin and fills exportOhneMidPointsEins
                                ' by reference.
                                Dim gegenPlatteOrigin As AS_Panel.AS_ExportKoordinatenSystem = GetKoordinatenMitteSaegeschnitt(pSaeGeSchnitt, exportOhneMidPointsEins)

                                ' The counterpart takes its own width, length and depth where
                                ' these are set; any value below tolerance falls back to this
                                ' groove's value.
                                Dim pGegenBearbeitungDaten As New AS_Panel.AS_Bearb
                                pGegenBearbeitungDaten.Width = pBearbeitungGegen.Width
                                If pGegenBearbeitungDaten.Width < AS_Static.IdentischToleranz Then pGegenBearbeitungDaten.Width = bearbWidth
                                pGegenBearbeitungDaten.Length = pBearbeitungGegen.Length
                                If pGegenBearbeitungDaten.Length < AS_Static.IdentischToleranz Then pGegenBearbeitungDaten.Length = lange
                                pGegenBearbeitungDaten.Depth = pBearbeitungGegen.Depth
                                If pGegenBearbeitungDaten.Depth < AS_Static.IdentischToleranz Then pGegenBearbeitungDaten.Depth = depth
                                pGegenBearbeitungDaten.KorrekturTyp = pBearbeitung.KorrekturTyp

                                If CreateGegenBearbeitung(AS_BearbeitungsType.Saegenut, gegenPlatteOrigin, exportOhneMidPointsEins, pGegenBearbeitungDaten, gegenplattenIDs, pModelSpace, gegenPlanteId, pIsPreView, pBearbSeite.IsWithSecondBohrung, gegenPlanteTaschenlenge) Then
                                    drehenNutSeite = True

                                    If pIsPreView Then
                                        ' The preview counterpart uses the opposite plane
                                        ' direction (nvY, -nvX), facing away from this plate's
                                        ' side.
                                        Dim pEbeneGegen As New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(faceMitrePointX, faceMitrePointY), New AS_Vector2d(nvY, -nvX), 90)
                                        gegenPlannteZOffset = pBearbeitungGegen.Depth
                                        ' The preview groove keeps this plate's length and Z but
                                        ' uses the counterpart's depth, width and priority.
                                        pSaeGeSchnitt = New AS_SaegeSchnitt(New AS_Point2d(-lange / 2, -pZFaktor), New AS_Point2d(lange / 2, -pZFaktor), pGegenBearbeitungDaten.Depth, pGegenBearbeitungDaten.Width, 0, pEbeneGegen, AS_SaegeSchnitt.AS_SaegeEndTyp.ObenBuendig, False, saegeSchnittKorr, pBearbeitungGegen.Priority)
                                        preViewSaegenuten.Add(pSaeGeSchnitt)
                                    End If

                                End If
                            End If

                            If drehenNutSeite Then

                                ' The plane is rebuilt and aligned with the centering and bottom
                                ' flags before the final groove is made from it.
                                pEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(faceMitrePointX, faceMitrePointY), New AS_Vector2d(-nvY, +nvX), 90)
                                pEbene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)

                                pSaeGeSchnitt = New AS_SaegeSchnitt(New AS_Point2d(-lange / 2, -pZFaktor), New AS_Point2d(lange / 2, -pZFaktor), depth, bearbWidth, 0, pEbene, AS_SaegeSchnitt.AS_SaegeEndTyp.ObenBuendig, False, saegeSchnittKorr, pBearbeitung.Priority)
                                ' The final groove also receives the raw OffsetZ, besides the Z
                                ' already built into its end points.
                                pSaeGeSchnitt.SetOffsetZ(pBearbSeite.OffsetZ)
                                ' Preview results go only to the caller's list, so the plate's own
                                ' groove collection is left unchanged.
                                If pIsPreView Then
                                    preViewSaegenuten.Add(pSaeGeSchnitt)
                                Else
                                    Me._Saegeschnitte.Add(pSaeGeSchnitt)
                                End If

                            End If
                        End If 'IsOk
                    Next
                End If
            End If
        Next
        ' Returns True whether or not any groove was added.
        Return True
    End Function

    ''' <summary>
    ''' Milling counterpart of BearbeitungSeiteSaegenut with the same parameters and placement
    ''' rules. It builds a two-point milling path instead of a saw groove, and carries tool index,
    ''' milling type and entry/exit types. It returns False only when width or depth is below
    ''' tolerance at the start.
    ''' </summary>
    Private Function BearbeitungSeiteFraesung(ByVal selectedLines As Collections.ArrayList, ByVal selectedLinesIsInvers As Collections.ArrayList, _
                                ByVal tranformX As Double, ByVal tranformY As Double, ByVal tranformX2 As Double, ByVal tranformY2 As Double, _
                                ByRef pBearbeitung As AS_Panel.AS_Bearb, ByRef pBearbeitungGegen As AS_Panel.AS_Bearb, ByRef pBearbeitungOben As AS_Panel.AS_Bearb, ByRef pBearbeitungUnten As AS_Panel.AS_Bearb, ByVal pModelSpace As AS_ModelSpace, ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, ByRef gegenplattenIDs As Collections.ArrayList, ByVal pIsPreView As Boolean, ByRef preViewFraesungen As Collections.ArrayList)


        ' Unlike the saw groove, width is not reset when it is flagged unset; a zero width is
        ' rejected below.
        Dim bearbWidth As Double = pBearbeitung.Width
        Dim depth As Double = pBearbeitung.Depth
        Dim lange As Double = pBearbeitung.Length
        If pBearbeitung.IsInAnklickEinzelModus Then
            If depth < AS_Static.IdentischToleranz Then depth = Mathe.Distance(pBearbSeite.X, pBearbSeite.Y, pBearbSeite.X2, pBearbSeite.Y2)
            If lange < AS_Static.IdentischToleranz Then lange = pBearbeitung.OffsetX
        End If

        ' Milling needs width and depth here; length is only checked later, per cut.
        If bearbWidth < AS_Static.IdentischToleranz OrElse depth < AS_Static.IdentischToleranz Then
            Return False
        End If

        Dim faceEndPunktX As Double = 0
        Dim faceEndPunktY As Double = 0
        Dim faceMitrePointX As Double = 0
        Dim faceMitrePointY As Double = 0
        Dim faceStartPunktX As Double = 0
        Dim faceStartPunktY As Double = 0
        Dim borderIndex As Integer = 0
        Dim index1 As Integer = 0
        Dim nvX As Double = 0
        Dim nvY As Double = 0
        Dim nvCenterX As Double = 0
        Dim nvCenterY As Double = 0
        Dim pSaeGeSchnitt As AS_FraesLinie = Nothing
        Dim pZFaktor As Double = 0
        Dim distanceOnUmriss As Double = 0
        Dim replaceIt As Boolean = False
        Dim invert As Boolean = False

        Dim xOfsset As Double = 0
        Dim yOfsset As Double = 0

        Dim distanceOnUmrissFromStart As Double = 0
        Dim midOfset As Double = AS_Static.MinTaschenLengthAtEcke
        Dim fromStart As Boolean = False
        Dim lineIndex As Integer = 0
        For index1 = 0 To selectedLines.Count - 1
            fromStart = True
            If fromStart Then
                lineIndex = selectedLines(index1)
                invert = selectedLinesIsInvers(index1)
                Dim knot As AS_BisetKnot = _Umriss.Knot(lineIndex)
                Dim knotNext As AS_BisetKnot = _Umriss.KnotNext(lineIndex)

                If knot IsNot Nothing AndAlso knotNext IsNot Nothing Then
                    nvX = knot.nvX
                    nvY = knot.nvY

                    pZFaktor = _Staerke / 2

                    Dim saegeSchnittKorr As AS_SaegeSchnitt.AS_Korrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                    ' Same Z and correction rules as for saw grooves: half thickness by default,
                    ' else OffsetZ from top or mirrored from bottom.
                    If Not pBearbSeite.IsMitteZ Then
                        pZFaktor = pBearbSeite.OffsetZ
                        If pBearbeitung.FromBottom Then pZFaktor = _Staerke - pBearbSeite.OffsetZ

                        Select Case pBearbeitung.KorrekturTyp
                            Case 0
                                saegeSchnittKorr = AS_SaegeSchnitt.AS_Korrektur.Middle
                            Case 1
                                saegeSchnittKorr = AS_SaegeSchnitt.AS_Korrektur.Right
                            Case 2
                                saegeSchnittKorr = AS_SaegeSchnitt.AS_Korrektur.Left
                        End Select

                    End If


                    distanceOnUmriss = knot.Laenge
                    xOfsset = 0
                    yOfsset = 0
                    Dim saegeMittelPunkte As New Collections.ArrayList

                    ' Center placement matches the saw groove: click point, picked point on the
                    ' edge, fixed distance from start or end, or centered between offsets.
                    If pBearbSeite.IsEinzelBearbeitung Then
                        If pBearbeitung.IsInAnklickEinzelModus Then
                            distanceOnUmrissFromStart = 0
                            saegeMittelPunkte.Add(distanceOnUmrissFromStart)
                            Mathe.VektorLaengs2d(tranformX, tranformY, tranformX2, tranformY2, nvCenterX, nvCenterY)
                            nvX = nvCenterY
                            nvY = -nvCenterX
                        Else
                            Dim abst As Double = Mathe.DistancePointToLine(knot.X, knot.Y, knot.nvX, knot.nvY, knot.Laenge, tranformX, tranformY)
                            If abst < AS_Static.IdentischToleranz Then
                                distanceOnUmrissFromStart = Mathe.TransformBy(knot.X, knot.Y, knot.nvX, knot.nvY, tranformX, tranformY)
                                Select Case pBearbSeite.DistanceType
                                    Case AS_Zuweisung.DistanceTyp.AbEckStart
                                        distanceOnUmrissFromStart = distanceOnUmrissFromStart + pBearbeitung.Length / 2
                                    Case AS_Zuweisung.DistanceTyp.AbEckEnd
                                        distanceOnUmrissFromStart = distanceOnUmrissFromStart - pBearbeitung.Length / 2
                                End Select
                                If distanceOnUmrissFromStart > -pBearbeitung.Length / 2 + midOfset AndAlso distanceOnUmrissFromStart < distanceOnUmriss + pBearbeitung.Length / 2 - midOfset Then
                                    saegeMittelPunkte.Add(distanceOnUmrissFromStart)
                                End If
                            End If
                        End If
                        invert = False
                    Else
                        If pBearbSeite.IsfixedLength Then
                            If pBearbSeite.FromEnd Then
                                distanceOnUmrissFromStart = distanceOnUmriss - pBearbSeite.EndDistance
                            Else
                                distanceOnUmrissFromStart = pBearbSeite.StartDistance
                            End If
                            lange = pBearbeitung.Length
                            If distanceOnUmrissFromStart > -pBearbeitung.Length / 2 + midOfset AndAlso distanceOnUmrissFromStart < distanceOnUmriss + pBearbeitung.Length / 2 - midOfset Then
                                saegeMittelPunkte.Add(distanceOnUmrissFromStart)
                            End If
                        Else
                            ' Edge minus both offsets gives the milled length, and the center lies
                            ' halfway into that span.
                            lange = distanceOnUmriss - pBearbSeite.EndOffset - pBearbSeite.StartOffset
                            If lange > AS_Static.MinTaschenLength Then
                                distanceOnUmrissFromStart = pBearbSeite.StartOffset + lange / 2
                                If distanceOnUmrissFromStart > -pBearbeitung.Length / 2 + midOfset AndAlso distanceOnUmrissFromStart < distanceOnUmriss + pBearbeitung.Length / 2 - midOfset Then
                                    saegeMittelPunkte.Add(distanceOnUmrissFromStart)
                                End If
                            End If
                        End If
                    End If

                    ' Numeric milling codes 0, 1, 20, 21, 30, 31, 40 and 41 map to the path types;
                    ' any other code stays Schrupper.
                    Dim fraesTyp As AS_FraesLinie.AS_FraeslineType = AS_FraesLinie.AS_FraeslineType.Schrupper
                    Select Case pBearbeitung.FraesTyp
                        Case 0
                            fraesTyp = AS_FraesLinie.AS_FraeslineType.Schrupper
                        Case 1
                            fraesTyp = AS_FraesLinie.AS_FraeslineType.Schlichter
                        Case 20
                            fraesTyp = AS_FraesLinie.AS_FraeslineType.Verrunden_Oben
                        Case 21
                            fraesTyp = AS_FraesLinie.AS_FraeslineType.Verrunden_Unten
                        Case 30
                            fraesTyp = AS_FraesLinie.AS_FraeslineType.Fase_Oben
                        Case 31
                            fraesTyp = AS_FraesLinie.AS_FraeslineType.Fase_Unten
                        Case 40
                            fraesTyp = AS_FraesLinie.AS_FraeslineType.Profil_Oben
                        Case 41
                            fraesTyp = AS_FraesLinie.AS_FraeslineType.Profil_Unten
                    End Select

                    Dim myIndex As Integer = 0
                    For myIndex = 0 To saegeMittelPunkte.Count - 1
                        If pBearbeitung.IsInAnklickEinzelModus Then
                            faceMitrePointX = tranformX
                            faceMitrePointY = tranformY
                        Else
                            faceEndPunktX = saegeMittelPunkte(myIndex)
                            ' Inverted edges measure the center from the far end of the edge.
                            If invert Then faceEndPunktX = distanceOnUmriss - saegeMittelPunkte(myIndex)

                            faceMitrePointX = knot.X + (faceEndPunktX * nvX)
                            faceMitrePointY = knot.Y + (faceEndPunktX * nvY)

                        End If

                        Dim pEbene As New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(faceMitrePointX, faceMitrePointY), New AS_Vector2d(-nvY, nvX), 90)
                        If lange > AS_Static.IdentischToleranz AndAlso depth > AS_Static.IdentischToleranz Then
                            ' The milling path is a straight two-knot polyline along the plane's X
                            ' axis from -lange/2 to lange/2 at height -pZFaktor, with direction
                            ' (1, 0).
                            Dim myBisetPol As AS_BisetPolyline = New AS_BisetPolyline
                            Dim myKnot As AS_BisetKnot = New AS_BisetKnot(-lange / 2, -pZFaktor, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                            myBisetPol.Add(myKnot, False)
                            myKnot = New AS_BisetKnot(lange / 2, -pZFaktor, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                            myBisetPol.Add(myKnot, False)
                            myBisetPol.Createpolyline(False, False)
                            ' Entry and exit codes are converted by GetEintauchTyp; this first
                            ' line serves as the reference for the counterpart origin.
                            pSaeGeSchnitt = New AS_FraesLinie(myBisetPol, bearbWidth, New AS_Vector2d(1, 0), depth, 0, pEbene, saegeSchnittKorr, False, GetEintauchTyp(pBearbeitung.FraesEinfahrTyp), GetEintauchTyp(pBearbeitung.FraesAusfahrTyp), pBearbeitung.Priority, New AS_Point2d(0, 0))
                            pSaeGeSchnitt.ToolIndex = pBearbeitung.ToolIndex
                            pSaeGeSchnitt.FraeslineType = fraesTyp
                            Dim drehenNutSeite As Boolean = True
                            Dim gegenPlanteId As Double = 0.0
                            Dim gegenPlannteZOffset As Double = 0.0
                            Dim gegenPlanteTaschenlenge As Double = 0.0

                            ' Unlike the saw groove, a counterpart is only made in fixed-length
                            ' mode.
                            If pBearbSeite.IsfixedLength AndAlso pBearbSeite.IsWithGegenstueck Then
                                drehenNutSeite = False

                                Dim exportOhneMidPointsEins As AS_Point3d = Nothing
                                Dim gegenPlatteOrigin As AS_Panel.AS_ExportKoordinatenSystem = GetKoordinatenMitteFraesung(pSaeGeSchnitt, exportOhneMidPointsEins)

                                Dim pGegenBearbeitungDaten As New AS_Panel.AS_Bearb
                                pGegenBearbeitungDaten.Width = pBearbeitungGegen.Width
                                ' Counterpart values below tolerance fall back to this milling's
                                ' width, length and depth.
                                If pGegenBearbeitungDaten.Width < AS_Static.IdentischToleranz Then pGegenBearbeitungDaten.Width = bearbWidth
                                pGegenBearbeitungDaten.Length = pBearbeitungGegen.Length
                                If pGegenBearbeitungDaten.Length < AS_Static.IdentischToleranz Then pGegenBearbeitungDaten.Length = lange
                                pGegenBearbeitungDaten.Depth = pBearbeitungGegen.Depth
                                If pGegenBearbeitungDaten.Depth < AS_Static.IdentischToleranz Then pGegenBearbeitungDaten.Depth = depth
                                pGegenBearbeitungDaten.KorrekturTyp = pBearbeitung.KorrekturTyp

                                ' Tool and milling type are taken from this milling, so both
                                ' plates use the same tool.
                                pGegenBearbeitungDaten.ToolIndex = pBearbeitung.ToolIndex
                                pGegenBearbeitungDaten.FraesTyp = pBearbeitung.FraesTyp

                                If CreateGegenBearbeitung(AS_BearbeitungsType.Fraesung, gegenPlatteOrigin, exportOhneMidPointsEins, pGegenBearbeitungDaten, gegenplattenIDs, pModelSpace, gegenPlanteId, pIsPreView, pBearbSeite.IsWithSecondBohrung, gegenPlanteTaschenlenge) Then
                                    drehenNutSeite = True

                                    If pIsPreView Then
                                        ' The preview counterpart path faces the opposite
                                        ' direction and uses the counterpart's width, depth,
                                        ' entry/exit types and priority.
                                        Dim pEbeneGegen As New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(faceMitrePointX, faceMitrePointY), New AS_Vector2d(nvY, -nvX), 90)
                                        gegenPlannteZOffset = pBearbeitungGegen.Depth
                                        myBisetPol = New AS_BisetPolyline
                                        myKnot = New AS_BisetKnot(-lange / 2, -pZFaktor, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                        myBisetPol.Add(myKnot, False)
                                        myKnot = New AS_BisetKnot(lange / 2, -pZFaktor, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                        myBisetPol.Add(myKnot, False)
                                        myBisetPol.Createpolyline(False, False)
                                        pSaeGeSchnitt = New AS_FraesLinie(myBisetPol, pGegenBearbeitungDaten.Width, New AS_Vector2d(1, 0), pGegenBearbeitungDaten.Depth, 0, pEbeneGegen, saegeSchnittKorr, False, GetEintauchTyp(pBearbeitungGegen.FraesEinfahrTyp), GetEintauchTyp(pBearbeitungGegen.FraesAusfahrTyp), pBearbeitungGegen.Priority, New AS_Point2d(0, 0))
                                        preViewFraesungen.Add(pSaeGeSchnitt)
                                    End If

                                End If

                            End If

                            If drehenNutSeite Then

                                ' The final path is rebuilt on a plane aligned by the centering
                                ' and bottom flags, then given tool, type and OffsetZ.
                                pEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(faceMitrePointX, faceMitrePointY), New AS_Vector2d(-nvY, +nvX), 90)
                                pEbene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)

                                myBisetPol = New AS_BisetPolyline
                                myKnot = New AS_BisetKnot(-lange / 2, -pZFaktor, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                myBisetPol.Add(myKnot, False)
                                myKnot = New AS_BisetKnot(lange / 2, -pZFaktor, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                myBisetPol.Add(myKnot, False)
                                myBisetPol.Createpolyline(False, False)
                                pSaeGeSchnitt = New AS_FraesLinie(myBisetPol, bearbWidth, New AS_Vector2d(1, 0), depth, 0, pEbene, saegeSchnittKorr, False, GetEintauchTyp(pBearbeitung.FraesEinfahrTyp), GetEintauchTyp(pBearbeitung.FraesAusfahrTyp), pBearbeitung.Priority, New AS_Point2d(0, 0))
                                pSaeGeSchnitt.ToolIndex = pBearbeitung.ToolIndex
                                pSaeGeSchnitt.FraeslineType = fraesTyp
                                pSaeGeSchnitt.SetOffsetZ(pBearbSeite.OffsetZ)
                                ' Preview paths go to the caller's list; otherwise the path is
                                ' stored in the plate's _Fraesungen.
                                If pIsPreView Then
                                    preViewFraesungen.Add(pSaeGeSchnitt)
                                Else
                                    Me._Fraesungen.Add(pSaeGeSchnitt)
                                End If


                            End If
                        End If 'IsOk
                    Next
                End If
            End If
        Next
        ' Returns True whether or not any milling line was added.
        Return True
    End Function

End Class
