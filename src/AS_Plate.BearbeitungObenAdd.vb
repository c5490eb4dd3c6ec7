' Turns one machining operation, given as a list of knots in an imported coordinate system, into a
' drill hole, pocket, saw cut or milling line on this plate. The import Z axis is compared with
' the plate's Z axis to decide whether the operation is taken from the top, from the bottom or
' rejected. The knots become a polyline, which is reoriented by the click point for saw and
' milling and then transformed into the plate's own coordinates. Outside preview the new object is
' appended to the plate's lists `_Bohrungen`, `_Polytaschen`, `_Saegeschnitte` or `_Fraesungen`.
' In preview it is only collected locally, turned into vertices in `pPreViewData`, and those
' vertices are projected back onto the import X/Y plane.
Option Strict On
Option Explicit On

Partial Public Class AS_Plate
    Inherits AS_Object3D



#Region "Add Machining Methoden"

    ''' <summary>
    ''' Returns True in preview, unless the direction check rejects the operation, or when at least
    ''' one object was added to the plate. For a top drill hole with four knots, `pData` is ByRef
    ''' and the caller's second knot may be moved. `pBearbeitung1` supplies depth, diameters, width,
    ''' correction and milling codes. `pAnklickX`/`pAnklickY` pick which end of a saw or milling
    ''' path is the start.
    ''' </summary>
    Public Function BearbeitungObenAdd(ByRef pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, _
                                            ByRef pData() As AS_Panel.AS_ExportBisetKnot, _
                                            ByVal pCount As Integer, _
                                            ByVal pBearbeitungsTyp As Byte, _
                                            ByVal pNonVerticalEnabled As Boolean, _
                                            ByVal pFromBackEnabled As Boolean, _
                                            ByVal pIsPreView As Boolean, _
                                            ByRef pBearbeitung1 As AS_Panel.AS_Bearb, _
                                            ByRef pPreViewData() As AS_Panel.AS_ExportBisetVertex3d, _
                                            ByVal pAnklickX As Single, _
                                            ByVal pAnklickY As Single) As Boolean


        Dim xImportE As AS_Vector3d
        Dim xEigenK As AS_CoordinatenSystem
        Dim xEigenKoordinaten As AS_Panel.AS_ExportKoordinatenSystem
        Dim xEigenE As AS_Vector3d
        Dim xNullPunkt As AS_Point3d

        Dim xBisetPolylineTeil As AS_BisetPolyline
        Dim xFlaechePolyline As AS_BisetPolyline

        Dim xX, xY, xZ As Double

        Dim xDelta As Double

        Dim xPointsInside() As AS_Panel.AS_ExportRechteck3D
        Dim xPointsEndAblauf() As AS_Panel.AS_ExportRechteck3D
        Dim xPointsEndAblaufCount As Integer
        Dim xPointsEndAblaufMaxMin As AS_Polyline
        Dim xPointsEndAblaufRadiusMaxMin As AS_Polyline

        Dim xPointsInsideEnabled As Boolean

        Dim xEbeneVon As AS_PlattenEbene

        Dim xInvertZEbene As Boolean

        Dim xBearbeitung As AS_Panel.AS_Bearb

        Dim xBohrung As AS_Bohrung
        Dim xPolyTasche As AS_PolyTasche
        Dim xSaegeSchnitt As AS_SaegeSchnitt
        Dim xFraesLinie As AS_FraesLinie

        Dim xTiefe As Double
        Dim xKorrekturTyp As AS_FraesLinie.AS_Korrektur
        Dim xFraesTyp As AS_FraesLinie.AS_FraeslineType
        Dim xDurchmesser As Double
        Dim xRadius As Double

        Dim xTiefe2 As Double
        Dim xKorrekturTypB As AS_FraesLinie.AS_Korrektur

        Dim xArrayListBohrungen As ArrayList
        Dim xArrayListPolyTaschen As ArrayList
        Dim xArrayListSaegeSchnitte As ArrayList
        Dim xArrayListFraesung As ArrayList

        Dim xSchliesen As Boolean

        Dim xAdd As Boolean
        Dim xKoordinaten As AS_Panel.AS_ExportKoordinatenSystem


        Dim xCount, xC As Integer
        Dim xCountPolylineFaces As Integer

        Dim xQ, xP As Double

        Dim xStartX As Double
        Dim xStartY As Double

        Dim xEndX As Double
        Dim xEndY As Double

        Dim xEIAZ As Double

        Dim xSchrX1, xSchrY1, xSchrX2 As Double

        Dim xDrauf As Boolean

        ' Starts from the plate's own coordinate system; it is replaced by the bottom-side system
        ' below when the operation comes from the back.
        xEigenKoordinaten = Koordinaten.GetKoordinaten()

        xX = 0.0
        xY = 0.0
        xZ = 0.0
        xP = 0.0
        xQ = 0.0
        xStartX = 0.0
        xStartY = 0.0
        xEndX = 0.0
        xEndY = 0.0
        xSchrX1 = 0.0
        xSchrY1 = 0.0
        xSchrX2 = 0.0
        xEIAZ = 0.0

        ' Only the Z axes of the import and plate systems are compared; they decide from which
        ' side the operation is applied.
        xImportE = New AS_Vector3d(pImportKoordinaten.VektorZ_X, pImportKoordinaten.VektorZ_Y, pImportKoordinaten.VektorZ_Z)
        xEigenE = New AS_Vector3d(xEigenKoordinaten.VektorZ_X, xEigenKoordinaten.VektorZ_Y, xEigenKoordinaten.VektorZ_Z)

        xNullPunkt = New AS_Point3d(xEigenKoordinaten.Origin_X, xEigenKoordinaten.Origin_Y, xEigenKoordinaten.Origin_Z)

        xInvertZEbene = False

        xAdd = False

        ' Defaults to the top plane; every object built below receives this plane, so changing it
        ' moves all operations to the other side.
        xEbeneVon = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.VonOben, New AS_Point2d(0.0, 0.0), New AS_Vector2d(0.0, 0.0), 90.0)

        '-- Prüfen ob Bereitung in Richtung Plattenstärke
        If Mathe.IsVektorIdent(xImportE, xEigenE, AS_Static.IdentischToleranz) Then
            'Bearbeitung in Z-Richtung übernehmen
        Else
            ' Reached only when the axes are not identical; if they are still collinear and back
            ' machining is allowed, the operation is mapped onto the bottom plane.
            If Mathe.IsVektorInLine(xImportE, xEigenE, AS_Static.IdentischToleranz) AndAlso pFromBackEnabled Then
                'Bearbeitung in Z-Richtung übernehmen, jedoch Z-Achse negativ
                xInvertZEbene = True
                xEbeneVon = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.VonUnten, New AS_Point2d(0.0, 0.0), New AS_Vector2d(0.0, 0.0), 90.0)

                ' Takes origin and axes from the bottom plane, so the Clone further down
                ' transforms the knots into bottom-side coordinates instead of top-side ones.
                xEigenK = Me.GetKoordinatenEbene(xEbeneVon, New AS_Point2d(0.0, 0.0))
                xEigenKoordinaten = xEigenK.GetKoordinaten()
                xEigenE = New AS_Vector3d(xEigenKoordinaten.VektorZ_X, xEigenKoordinaten.VektorZ_Y, xEigenKoordinaten.VektorZ_Z)

                xNullPunkt = New AS_Point3d(xEigenKoordinaten.Origin_X, xEigenKoordinaten.Origin_Y, xEigenKoordinaten.Origin_Z)
            Else
                ' A tilted operation keeps the top-plane coordinates; otherwise the method returns
                ' False at once, even in preview, and leaves `pPreViewData` untouched.
                If pNonVerticalEnabled = True Then
                    'Bearbeitung ist nicht Verikal und wird gerade gekiped
                Else
                    Return False
                End If
            End If
        End If

        ' All shapes are closed polylines except milling lines, which stay open.
        xSchliesen = True

        If pBearbeitungsTyp = AS_Panel.AS_Bearb.AS_Typ.BohrungOben Then
            ' With four knots, if the first two coincide within tolerance, the second is moved by
            ' half the diameter along X, so the start-to-end distance later equals the radius.
            ' Example: Diameter 8, knot 0 at (10,20) moves knot 1 to (14,20), giving radius 4 and
            ' diameter 8 again.
            If UBound(pData) = 3 Then
                If Mathe.Distance(pData(0).X, pData(0).Y, pData(1).X, pData(1).Y) < AS_Static.IdentischToleranz Then
                    pData(1).X = pData(0).X + pBearbeitung1.Diameter / 2
                    pData(1).Y = pData(0).Y
                End If
            End If
        ElseIf pBearbeitungsTyp = AS_Panel.AS_Bearb.AS_Typ.Fraesen Then
            xSchliesen = False
        End If

        '-- Konvertieren in Knoten- , sowie Punktmengen
        xBisetPolylineTeil = New AS_BisetPolyline(True)

        ' If the knots cannot be set, nothing is built and the result depends only on
        ' `pIsPreView`.
        If xBisetPolylineTeil.SetKnots(pData, pCount, xSchliesen) Then

            xPointsInside = Nothing
            xPointsEndAblauf = Nothing
            xPointsEndAblaufCount = 0
            xPointsEndAblaufMaxMin = Nothing
            xPointsEndAblaufRadiusMaxMin = Nothing
            ' Prepares the plate outline data used by `IsInside`; when this returns False the
            ' inside test is skipped and every hole counts as on the plate.
            xPointsInsideEnabled = InitPointInside(xPointsInside, xPointsEndAblauf, xPointsEndAblaufCount, xPointsEndAblaufMaxMin, xPointsEndAblaufRadiusMaxMin)

            'Point2Point Abfrage durchführen um Richtung zu bestimmen
            If pBearbeitungsTyp = AS_Panel.AS_Bearb.AS_Typ.Saegen OrElse pBearbeitungsTyp = AS_Panel.AS_Bearb.AS_Typ.Fraesen Then
                ' The path is reversed when the click lies nearer its end, so the clicked end
                ' always becomes the start of the saw cut or milling line.
                If Not xBisetPolylineTeil.PointNearerToStart(pAnklickX, pAnklickY) Then
                    xBisetPolylineTeil.ReversDirection()
                End If
            End If


            ' Maps the knots from the import system into the plate system chosen above (top or
            ' bottom); every case below reads coordinates from this copy.
            xFlaechePolyline = xBisetPolylineTeil.Clone(pImportKoordinaten, xEigenKoordinaten, New AS_Vector2d(1.0, 0.0), 90.0)

            xDelta = 0.0
            xTiefe2 = 0.0
            xTiefe = 0.0

            xArrayListBohrungen = New ArrayList
            xArrayListPolyTaschen = New ArrayList
            xArrayListSaegeSchnitte = New ArrayList
            xArrayListFraesung = New ArrayList

            If xInvertZEbene Then
                xStartY = -xStartY
                xEndY = -xEndY
                xEIAZ = -xEIAZ

                xSchrY1 = -xSchrY1

            End If

            xBearbeitung = pBearbeitung1

            Select Case pBearbeitungsTyp
                Case AS_Panel.AS_Bearb.AS_Typ.BohrungOben

                    xBohrung = Nothing

                    ' A through operation ignores `Depth` and uses the plate thickness `_Staerke`;
                    ' the same rule is repeated for every type.
                    xTiefe = xBearbeitung.Depth

                    If xBearbeitung.IsDrillThrough Then
                        xTiefe = _Staerke
                    End If

                    ' The start knot is the hole centre, and the distance to the end knot is taken
                    ' as the radius. If that distance exceeds the tolerance, it overrides
                    ' `Diameter`. Example: start (10,20), end (13,24) gives radius 5 and diameter
                    ' 10.
                    If xFlaechePolyline.GetStartKnot(xStartX, xStartY, 0.0, 0.0) AndAlso xFlaechePolyline.GetEndKnot(xEndX, xEndY, 0.0, 0.0) Then
                        xDurchmesser = xBearbeitung.Diameter
                        xRadius = Mathe.Distance(xStartX, xStartY, xEndX, xEndY)

                        If xRadius > AS_Static.IdentischToleranz Then
                            xDurchmesser = xRadius * 2.0
                        End If

                        xBohrung = New AS_Bohrung(New AS_Point2d(xStartX, xStartY), New AS_Vector2d(1.0, 0.0), xDurchmesser, xTiefe, 0.0, xBearbeitung.IsDrillThrough, xEbeneVon, xBearbeitung.Priority)
                        xDrauf = False

                        ' The hole is accepted when no outline data exists or when it lies inside
                        ' the plate.
                        If Not xPointsInsideEnabled OrElse IsInside(xBohrung, xPointsInside, xPointsEndAblauf, xPointsEndAblaufCount, xPointsEndAblaufMaxMin, xPointsEndAblaufRadiusMaxMin) Then
                            'Bohrung hinzufügen
                            xDrauf = True
                        End If

                        ' Preview collects the hole even if it lies outside, so it is still drawn;
                        ' only accepted holes reach `_Bohrungen` and set `xAdd`.
                        If pIsPreView Then
                            xArrayListBohrungen.Add(xBohrung)
                        Else
                            If xDrauf Then
                                _Bohrungen.Add(xBohrung)
                                xAdd = True
                            End If
                        End If

                        ' A second, stepped hole uses `Diameter2`/`Depth2` at the same centre. It
                        ' is never drilled through and is created only when the first hole was
                        ' accepted and both values exceed the tolerance.
                        If xDrauf AndAlso xBearbeitung.Diameter2 > AS_Static.IdentischToleranz AndAlso xBearbeitung.Depth2 > AS_Static.IdentischToleranz Then
                            xBohrung = New AS_Bohrung(New AS_Point2d(xStartX, xStartY), New AS_Vector2d(1.0, 0.0), xBearbeitung.Diameter2, xBearbeitung.Depth2, 0.0, False, xEbeneVon, xBearbeitung.Priority)

                            If pIsPreView Then
                                xArrayListBohrungen.Add(xBohrung)
                            Else
                                _Bohrungen.Add(xBohrung)
                            End If

                        End If
                    End If

                Case AS_Panel.AS_Bearb.AS_Typ.NutTasche

                    xTiefe = xBearbeitung.Depth

                    If xBearbeitung.IsDrillThrough Then
                        xTiefe = _Staerke
                    End If

                    ' Zero-length paths produce no pocket; otherwise the polyline is built and
                    ' explicitly closed to form the pocket outline.
                    If xFlaechePolyline.Lenght > AS_Static.IdentischToleranz Then
                        xFlaechePolyline.Createpolyline(False, False)
                        xFlaechePolyline.PolylineClose()

                        xPolyTasche = New AS_PolyTasche(xFlaechePolyline, New AS_Vector2d(1.0, 0.0), xTiefe, 0.0, xEbeneVon, xBearbeitung.Priority, New AS_Point2d(0.0, 0.0))

                        If pIsPreView Then
                            xArrayListPolyTaschen.Add(xPolyTasche)
                        Else
                            _Polytaschen.Add(xPolyTasche)
                            xAdd = True
                        End If
                    End If

                Case AS_Panel.AS_Bearb.AS_Typ.Saegen

                    xSaegeSchnitt = Nothing

                    xTiefe = xBearbeitung.Depth

                    If xBearbeitung.IsDrillThrough Then
                        xTiefe = _Staerke
                    End If

                    If xFlaechePolyline.Lenght > AS_Static.IdentischToleranz Then
                        If xFlaechePolyline.GetStartKnot(xStartX, xStartY, 0.0, 0.0) AndAlso xFlaechePolyline.GetEndKnot(xEndX, xEndY, 0.0, 0.0) Then
                            ' Codes 0, 1 and 2 give middle, right and left correction; any other
                            ' code keeps Right. The milling enum value is then converted to the
                            ' saw enum with CType.
                            xKorrekturTypB = AS_FraesLinie.AS_Korrektur.Right

                            Select Case xBearbeitung.KorrekturTyp
                                Case 0
                                    xKorrekturTypB = AS_FraesLinie.AS_Korrektur.Middle
                                Case 1
                                    xKorrekturTypB = AS_FraesLinie.AS_Korrektur.Right
                                Case 2
                                    xKorrekturTypB = AS_FraesLinie.AS_Korrektur.Left
                            End Select

                            ' Runs from start knot to end knot with tilt 90 plus `Neigung`; for
                            ' example, a `Neigung` of 15 gives 105.
                            xSaegeSchnitt = New AS_SaegeSchnitt(New AS_Point2d(xStartX, xStartY), New AS_Point2d(xEndX, xEndY), xTiefe, xBearbeitung.Width, 90 + xBearbeitung.Neigung, xEbeneVon, AS_SaegeSchnitt.AS_SaegeEndTyp.ObenBuendig, False, CType(xKorrekturTypB, AS_SaegeSchnitt.AS_Korrektur), xBearbeitung.Priority)

                            If pIsPreView Then
                                xArrayListSaegeSchnitte.Add(xSaegeSchnitt)
                            Else
                                _Saegeschnitte.Add(xSaegeSchnitt)
                                xAdd = True
                            End If
                        End If
                    End If

                Case AS_Panel.AS_Bearb.AS_Typ.Fraesen

                    xFraesLinie = Nothing

                    xTiefe = xBearbeitung.Depth

                    If xBearbeitung.IsDrillThrough Then
                        xTiefe = _Staerke
                    End If

                    If xFlaechePolyline.Lenght > AS_Static.IdentischToleranz Then
                        xKorrekturTyp = AS_FraesLinie.AS_Korrektur.Right

                        Select Case xBearbeitung.KorrekturTyp
                            Case 0
                                xKorrekturTyp = AS_FraesLinie.AS_Korrektur.Middle
                            Case 1
                                xKorrekturTyp = AS_FraesLinie.AS_Korrektur.Right
                            Case 2
                                xKorrekturTyp = AS_FraesLinie.AS_Korrektur.Left
                        End Select

                        ' Built without closing, matching the open knot list chosen for milling.
                        xFlaechePolyline.Createpolyline(False, False)

                        xFraesTyp = AS_FraesLinie.AS_FraeslineType.Schrupper

                        ' Codes 0/1 give rough and finish, 20/21 rounding, 30/31 chamfer and 40/41
                        ' profile, each top/bottom; unlisted codes keep Schrupper.
                        Select Case xBearbeitung.FraesTyp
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

                        ' Half of `Diameter` is passed as the tool radius; `Depth2` and `Width`
                        ' are each passed twice; entry and exit types are converted by
                        ' `GetEintauchTyp`.
                        xFraesLinie = New AS_FraesLinie(xFlaechePolyline, xBearbeitung.Width, New AS_Vector2d(1.0, 0.0), xTiefe, 0.0, xEbeneVon, xKorrekturTyp, xBearbeitung.Diameter / 2, xBearbeitung.Depth2, xBearbeitung.Depth2, xBearbeitung.Diameter2, xBearbeitung.Width, xBearbeitung.Length, xFraesTyp, xBearbeitung.OffsetX, xBearbeitung.OffsetY, xBearbeitung.ToolIndex, False, GetEintauchTyp(xBearbeitung.FraesEinfahrTyp), GetEintauchTyp(xBearbeitung.FraesAusfahrTyp), xBearbeitung.Priority, New AS_Point2d(0.0, 0.0))

                        If pIsPreView Then
                            xArrayListFraesung.Add(xFraesLinie)
                        Else
                            _Fraesungen.Add(xFraesLinie)
                            xAdd = True
                        End If
                    End If

            End Select

            ' Preview uses two passes. The first sums a vertex estimate per collected object to
            ' size `pPreViewData`. The second lets each object write its faces using the running
            ' index `xCountPolylineFaces`, which starts at -1. The final loop projects indices 0
            ' up to that index.
            If pIsPreView Then
                xCount = 0
                xCountPolylineFaces = -1

                Select Case pBearbeitungsTyp
                    Case AS_Panel.AS_Bearb.AS_Typ.BohrungOben
                        xBohrung = Nothing

                        For xC = 0 To xArrayListBohrungen.Count - 1

                            xBohrung = CType(xArrayListBohrungen.Item(xC), AS_Bohrung)

                            ' Each hole reserves its `FacesCount` plus 4 entries. ReDim with the
                            ' sum gives one more element, so an empty list still yields a
                            ' one-element array.
                            xCount += xBohrung.FacesCount + 1 + 3

                        Next

                        ReDim pPreViewData(xCount)

                        For xC = 0 To xArrayListBohrungen.Count - 1

                            xBohrung = CType(xArrayListBohrungen.Item(xC), AS_Bohrung)

                            xKoordinaten = GetKoordinatenBohrung(xBohrung)

                            ' Each hole is drawn in its own coordinate system from
                            ' `GetKoordinatenBohrung`, with the plate thickness passed along.
                            xBohrung.GetFaces(xCountPolylineFaces, 60, xC, xKoordinaten, _Staerke, pPreViewData, True)
                        Next

                    Case AS_Panel.AS_Bearb.AS_Typ.NutTasche
                        xPolyTasche = Nothing

                        For xC = 0 To xArrayListPolyTaschen.Count - 1

                            xPolyTasche = CType(xArrayListPolyTaschen.Item(xC), AS_PolyTasche)

                            ' A pocket reserves one entry per polyline point plus one.
                            xCount += xPolyTasche.Polyline.Count + 1

                        Next

                        ReDim pPreViewData(xCount)

                        For xC = 0 To xArrayListPolyTaschen.Count - 1

                            xPolyTasche = CType(xArrayListPolyTaschen.Item(xC), AS_PolyTasche)

                            xKoordinaten = GetKoordinatenPolyTasche(xPolyTasche)

                            ' Pocket faces take depth, angle vector and tilt from the pocket
                            ' itself rather than from the plate thickness.
                            xPolyTasche.Polyline.GetFaces(xCountPolylineFaces, 60, xC, xPolyTasche.Tiefe, xKoordinaten, pPreViewData, xPolyTasche.WinkelVektor, xPolyTasche.Neigung, True)
                        Next

                    Case AS_Panel.AS_Bearb.AS_Typ.Saegen
                        xSaegeSchnitt = Nothing

                        For xC = 0 To xArrayListSaegeSchnitte.Count - 1

                            xSaegeSchnitt = CType(xArrayListSaegeSchnitte.Item(xC), AS_SaegeSchnitt)

                            ' Every saw cut reserves a fixed 5 entries regardless of its length.
                            xCount += 5

                        Next

                        ReDim pPreViewData(xCount)

                        For xC = 0 To xArrayListSaegeSchnitte.Count - 1

                            xSaegeSchnitt = CType(xArrayListSaegeSchnitte.Item(xC), AS_SaegeSchnitt)

                            xKoordinaten = GetKoordinatenSaegeschnitt(xSaegeSchnitt)

                            xSaegeSchnitt.GetFaces(xCountPolylineFaces, 60, xC, xKoordinaten, _Staerke, pPreViewData, True)
                        Next

                    Case AS_Panel.AS_Bearb.AS_Typ.Fraesen
                        'Fräs- und Schlichtkante
                        xFraesLinie = Nothing

                        For xC = 0 To xArrayListFraesung.Count - 1

                            xFraesLinie = CType(xArrayListFraesung.Item(xC), AS_FraesLinie)

                            ' A milling line reserves its polyline point count plus 9 entries.
                            xCount += xFraesLinie.Polyline.Count + 1 + 8

                        Next

                        ReDim pPreViewData(xCount)

                        For xC = 0 To xArrayListFraesung.Count - 1

                            xFraesLinie = CType(xArrayListFraesung.Item(xC), AS_FraesLinie)

                            xKoordinaten = GetKoordinatenFraesung(xFraesLinie)

                            xFraesLinie.GetFaces(xCountPolylineFaces, 60, xC, xKoordinaten, pPreViewData, _Staerke, True)
                        Next

                End Select


                ' Each vertex is turned into import-system X/Y by subtracting the import origin
                ' and taking dot products with the import X and Y axes. Z is left unchanged.
                ' Example: origin (100,0,0), X axis (1,0,0), Y axis (0,1,0), vertex (130,40,5)
                ' gives X 30, Y 40. Results are stored as Single.
                For xC = 0 To xCountPolylineFaces
                    xP = (pPreViewData(xC).X - pImportKoordinaten.Origin_X) * pImportKoordinaten.VektorX_X + (pPreViewData(xC).Y - pImportKoordinaten.Origin_Y) * pImportKoordinaten.VektorX_Y + (pPreViewData(xC).Z - pImportKoordinaten.Origin_Z) * pImportKoordinaten.VektorX_Z
                    xQ = (pPreViewData(xC).X - pImportKoordinaten.Origin_X) * pImportKoordinaten.VektorY_X + (pPreViewData(xC).Y - pImportKoordinaten.Origin_Y) * pImportKoordinaten.VektorY_Y + (pPreViewData(xC).Z - pImportKoordinaten.Origin_Z) * pImportKoordinaten.VektorY_Z

                    pPreViewData(xC).X = CSng(xP)
                    pPreViewData(xC).Y = CSng(xQ)

                Next
            End If

        End If

        ' True for any preview that passed the direction check, and otherwise only when `xAdd` was
        ' set by an accepted hole, pocket, saw cut or milling line.
        If pIsPreView OrElse xAdd Then
            Return True
        Else
            Return False
        End If

    End Function


#End Region

End Class
