' Takes a machining that belongs to an opposing panel (drilling, rectangular pocket, saw cut,
' milling line, test hole or tenon) and, if it meets this plate, builds a matching machining in
' this plate's own coordinates. The machining's coordinate system is compared with the plate's. If
' its Z axis runs along the plate normal, the face path projects its origin onto the top or bottom
' face and tests it against the plate outline polygon and any tessellation. In every other case
' the edge path looks for a contour end face in front of the machining origin. A hit adds new
' objects to the plate's machining lists (not in preview) and returns True; the edge path also
' reports an overlap through the ByRef argument.
Imports System.Math

Partial Public Class AS_Plate
    Inherits AS_Object3D


#Region "Bearbeitungen gegenstehende Platte"
    ''' <summary>
    ''' Returns True when the machining origin lands on this plate: either on a face inside the
    ''' outline, or in front of an end face within the allowed overlap. pBohrKoordinaten supplies
    ''' the origin and axis. pVektorpoint is a second point, used by every type except Bohrung, that
    ''' fixes the in-plane direction of pockets, cuts, milling lines and tenons. When pIsPreView is
    ''' True, only the hit test runs and pUeberlappung is set; nothing is added. pUeberlappung keeps
    ''' 0.0 on every False return and on face hits; only an edge hit writes a value.
    ''' </summary>
    Private Function RecievesGegenBearbeitung(ByVal pBearbeitungsType As AS_Plate.AS_BearbeitungsType, _
                                              ByVal pBohrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, _
                                              ByVal pVektorpoint As AS_Point3d, _
                                              ByVal pBearbeitungGegen As AS_Panel.AS_Bearb, _
                                              ByVal pIsPreView As Boolean, ByVal pIsWithSecondBohrung As Boolean, _
                                              ByRef pUeberlappung As Double) As Boolean


        Dim IstRechteckPunktIn As Boolean
        ' lboolFlip True means the machining axis points against the plate Z axis. The face at the
        ' plate origin and the polygon's X/Y vertices are then used. False means the opposite
        ' face, the UntenX/UntenY vertices and a VonUnten plane with mirrored Y.
        Dim lboolFlip As Boolean = False
        Dim lKoord As AS_Panel.AS_ExportKoordinatenSystem
        Dim lBearbPoint As AS_Point3d
        Dim lEbenenPoint As AS_Point3d
        Dim lEbenenVector As AS_Vector3d
        Dim lBearbVector As AS_Vector3d
        Dim lKreuzungsPunkt As AS_Point3d
        ' Set only when the machining axis is identical or opposite to the plate normal within
        ' IdentischToleranz; it chooses the face path, and otherwise the edge path runs.
        Dim lBoolKreuzung As Boolean

        ' All local X, Y and Z values below are dot products of a world offset from this system's
        ' origin with its axis vectors.
        lKoord = Koordinaten.GetKoordinaten
        ' Origin and Z axis of the incoming machining, as world point and direction.
        lBearbPoint = New AS_Point3d(pBohrKoordinaten.Origin_X, pBohrKoordinaten.Origin_Y, pBohrKoordinaten.Origin_Z)
        lBearbVector = New AS_Vector3d(pBohrKoordinaten.VektorZ_X, pBohrKoordinaten.VektorZ_Y, pBohrKoordinaten.VektorZ_Z)

        lEbenenVector = New AS_Vector3d(lKoord.VektorZ_X, lKoord.VektorZ_Y, lKoord.VektorZ_Z)
        lEbenenPoint = New AS_Point3d(lKoord.Origin_X, lKoord.Origin_Y, lKoord.Origin_Z)

        ' Reset first so that every False return and every face hit leaves 0.0 for the caller.
        pUeberlappung = 0.0

        ' Äußere Ebene als Ebene verwenden und ersetzen
        ' Boolean, wird ewegung in positive Z. Richtung durchgeführt,
        ' also sin die Drehrichtungen anders, -1.0
        If Mathe.IsVektorIdent(Koordinaten.VektorZ, _
                               New AS_Vector3d(-pBohrKoordinaten.VektorZ_X, _
                                               -pBohrKoordinaten.VektorZ_Y, _
                                               -pBohrKoordinaten.VektorZ_Z), _
                               AS_Static.IdentischToleranz) = True Then

            ' The axis is opposite to plate Z, so the machining enters through the face at the
            ' plate origin; lEbenenPoint stays at that origin.
            lboolFlip = True
            lBoolKreuzung = True
        Else
            If Mathe.IsVektorIdent(Koordinaten.VektorZ, _
                                   New AS_Vector3d(pBohrKoordinaten.VektorZ_X, _
                                                   pBohrKoordinaten.VektorZ_Y, _
                                                   pBohrKoordinaten.VektorZ_Z), _
                                   AS_Static.IdentischToleranz) = True Then
                ' The axis matches plate Z, so the machining enters through the face one thickness
                ' below the origin; lEbenenPoint is moved below.
                lboolFlip = False
                lBoolKreuzung = True

                ' Ebene auf gegenüberliegende Plattenseite ersetzen
                ' und Flipen, da die Ebene in positive
                ' Verlängerung der Z-Richtung erstellt wurde
                ' aber in umgekehrter Richtung in die Bohrworte zeigt
                lEbenenPoint = New AS_Point3d(lKoord.Origin_X + _Staerke * -lKoord.VektorZ_X, _
                                              lKoord.Origin_Y + _Staerke * -lKoord.VektorZ_Y, _
                                              lKoord.Origin_Z + _Staerke * -lKoord.VektorZ_Z)
            End If
        End If

        ' Zinken machinings never take the face path, even when the axis lies along the normal;
        ' they go to the edge path, where only the parallel test and the end-face checks decide.
        If lBoolKreuzung AndAlso _
           pBearbeitungsType <> AS_Plate.AS_BearbeitungsType.Zinken Then

            ' --- oberer Bereich ---

            ' Alle verschidenen Bearbeitungstypen können an dieser Stelle behandelt werden
            ' Die Boolischen Fälle bei der Überprüfung lediglich durchlaufen und keine Filterung durchführen

            ' lokale z-Koordinate berechnen
            Dim lEbenenLocalZ As Double
            ' Signed distance of the machining origin from the chosen face plane, measured along
            ' plate Z. The origin must lie on that face within IdentischToleranz, otherwise the
            ' function returns False before any polygon work.
            lEbenenLocalZ = (lBearbPoint.X - lEbenenPoint.X) * lKoord.VektorZ_X + _
                            (lBearbPoint.Y - lEbenenPoint.Y) * lKoord.VektorZ_Y + _
                            (lBearbPoint.Z - lEbenenPoint.Z) * lKoord.VektorZ_Z

            If Abs(lEbenenLocalZ) > AS_Static.IdentischToleranz Then Return False

            ' Bohrwinkel in polygonfläche locale X Y koordinaten umrechnen
            Dim lEbenenlocalX, lEbenenlocalY As Double
            lEbenenlocalX = 0.0
            lEbenenlocalY = 0.0
            lKreuzungsPunkt = New AS_Point3d(0.0, 0.0, 0.0)
            ' The machining axis is intersected with the face plane, and the intersection point is
            ' projected onto plate X and Y relative to the plate origin. Because the plane point
            ' differs from the origin only along Z, the X/Y result matches a projection relative
            ' to the plane point when the axes are orthogonal.
            If Mathe.KreuzungsPunktEbene(lBearbPoint, _
                                         lBearbVector, _
                                         lEbenenPoint, _
                                         lEbenenVector, _
                                         lKreuzungsPunkt) = True Then

                lEbenenlocalX = (lKreuzungsPunkt.X - lKoord.Origin_X) * lKoord.VektorX_X + _
                                (lKreuzungsPunkt.Y - lKoord.Origin_Y) * lKoord.VektorX_Y + _
                                (lKreuzungsPunkt.Z - lKoord.Origin_Z) * lKoord.VektorX_Z

                lEbenenlocalY = (lKreuzungsPunkt.X - lKoord.Origin_X) * lKoord.VektorY_X + _
                                (lKreuzungsPunkt.Y - lKoord.Origin_Y) * lKoord.VektorY_Y + _
                                (lKreuzungsPunkt.Z - lKoord.Origin_Z) * lKoord.VektorY_Z

            Else

                ' When no intersection is found, the world X and Y of the machining origin are
                ' used unchanged as local values.
                lEbenenlocalX = lBearbPoint.X
                lEbenenlocalY = lBearbPoint.Y

            End If

            ' check 2d bounding box
            If BoundingBox2d.PointIsIn(lEbenenlocalX, _
                                       lEbenenlocalY, AS_Static.IdentischToleranz) = False Then Return False


            ' Prüfung ob Punkt innerhalb der Polygonlinie liegt
            Dim lPunktBohr As New AS_Point2d(lEbenenlocalX, lEbenenlocalY)
            Dim lPoly As AS_Polyline
            Dim lBisetvertex3ds() As AS_Panel.AS_ExportBisetVertex3d
            Dim rechtecke1() As AS_Panel.AS_ExportRechteck3D
            Dim rechtecke2() As AS_Panel.AS_ExportRechteck3D

            Dim lIstPunktIn As Boolean = False

            Dim lHandingCount As Integer = 0
            Dim x, y As Integer

            Dim lMinX As Single = 0.0F
            Dim lMinY As Single = 0.0F
            Dim lMaxX As Single = 0.0F
            Dim lMaxY As Single = 0.0F
            Dim lPolyFlag As Boolean = False

            ' lokale Koordinaten Polygon erstellen
            If Me.GetPolygonLines(lBisetvertex3ds, _
                                  rechtecke1, rechtecke2, lHandingCount, _
                                  lMinX, lMinY, lMaxX, lMaxY, lPolyFlag, _
                                  True, False, True) = True Then

                If lBisetvertex3ds Is Nothing = False Then

                    lPoly = New AS_Polyline
                    ' The polygon takes every array element except the last. Flipped hits use the
                    ' vertex X/Y, and the opposite face uses UntenX/UntenY, so the outline tested
                    ' belongs to the face the machining enters.
                    If lboolFlip = True Then

                        For x = 0 To UBound(lBisetvertex3ds) - 1
                            lPoly.Add(New AS_Vertex2d(lBisetvertex3ds(x).X, lBisetvertex3ds(x).Y))
                        Next
                    Else
                        ' mirror xAxis
                        For y = 0 To UBound(lBisetvertex3ds) - 1
                            lPoly.Add(New AS_Vertex2d(lBisetvertex3ds(y).UntenX, lBisetvertex3ds(y).UntenY))
                        Next
                    End If

                    ' With fewer than three vertices no area is enclosed and the point counts as
                    ' outside. Close is called before PunktInnerhalb so the test runs on a closed
                    ' outline.
                    If lPoly.Count > 2 Then
                        lPoly.Close()

                        ' Prüfung ob Punkt innerhalb der Polygonlinie liegt
                        If lPoly.PunktInnerhalb(lPunktBohr, AS_Static.IdentischToleranz) = True Then
                            lIstPunktIn = True

                            ' Falls Tesselation vorhanden, darin prüfen
                            If lHandingCount > 0 Then
                                lIstPunktIn = False
                                IstRechteckPunktIn = Me.IsPointInTessilation(lEbenenlocalX, lEbenenlocalY, lboolFlip)
                                If IstRechteckPunktIn = True Then lIstPunktIn = True
                            End If

                        End If

                    End If
                End If
            End If

            ' Reached only on a hit. The Return True below runs in preview as well. It also runs
            ' for types the Select does not handle, such as Zapfen, which then add nothing on the
            ' face path.
            If lIstPunktIn = True Then

                ' Delete Preview
                If pIsPreView = False Then

                    Dim localX, localY As Double
                    Dim bearbpoint As AS_Point3d

                    localX = 0.0
                    localY = 0.0

                    ' Bohrung needs no direction. Every other type intersects the axis through
                    ' pVektorpoint with the same face plane to get a second local point (localX,
                    ' localY). lKreuzungsPunkt is reused here; lEbenenlocalX/Y already hold the
                    ' first result.
                    Select Case pBearbeitungsType
                        Case AS_BearbeitungsType.Bohrung


                        Case Else
                            bearbpoint = New AS_Point3d(pVektorpoint.X, pVektorpoint.Y, pVektorpoint.Z)

                            If Mathe.KreuzungsPunktEbene(bearbpoint, _
                                       lBearbVector, _
                                       lEbenenPoint, _
                                       lEbenenVector, _
                                       lKreuzungsPunkt) = True Then

                                localX = (lKreuzungsPunkt.X - lKoord.Origin_X) * lKoord.VektorX_X + _
                                                (lKreuzungsPunkt.Y - lKoord.Origin_Y) * lKoord.VektorX_Y + _
                                                (lKreuzungsPunkt.Z - lKoord.Origin_Z) * lKoord.VektorX_Z

                                localY = (lKreuzungsPunkt.X - lKoord.Origin_X) * lKoord.VektorY_X + _
                                                (lKreuzungsPunkt.Y - lKoord.Origin_Y) * lKoord.VektorY_Y + _
                                                (lKreuzungsPunkt.Z - lKoord.Origin_Z) * lKoord.VektorY_Z

                            Else

                                localX = bearbpoint.X
                                localY = bearbpoint.Y

                            End If

                    End Select

                    ' Default plane for a flipped hit, with origin (0, 0), X direction (1, 0) and
                    ' angle 90.0.
                    Dim ebene As AS_PlattenEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.VonOben, _
                                                                       New AS_Point2d(0, 0), _
                                                                       New AS_Vector2d(1, 0), _
                                                                       90.0)
                    ' On the opposite face the plane becomes VonUnten, and both points' Y values
                    ' are negated. This happens after the polygon test, which ran on the
                    ' unmirrored values. Example: a hit at local (100, 30) is stored at (100,
                    ' -30).
                    If lboolFlip = False Then
                        ebene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.VonUnten, _
                                                                           New AS_Point2d(0, 0), _
                                                                           New AS_Vector2d(1, 0), _
                                                                           90.0)
                        lEbenenlocalY = -lEbenenlocalY
                        localY = -localY
                    End If

                    Dim lBohrungtiefe As Double
                    Select Case pBearbeitungsType

                        Case AS_BearbeitungsType.Bohrung
                            ' Depth is taken as given, or replaced by the full plate thickness for
                            ' drill-through. Example: Depth 12, _Staerke 19, IsDrillThrough True
                            ' gives 19.
                            lBohrungtiefe = pBearbeitungGegen.Depth
                            If pBearbeitungGegen.IsDrillThrough = True Then lBohrungtiefe = _Staerke

                            Dim lBohrung As New AS_Bohrung(New AS_Point2d(lEbenenlocalX, lEbenenlocalY), _
                                                            New AS_Vector2d(1, 0), _
                                                            pBearbeitungGegen.Diameter, _
                                                            lBohrungtiefe, _
                                                            0.0, _
                                                            pBearbeitungGegen.IsDrillThrough, _
                                                            ebene, _
                                                            pBearbeitungGegen.Priority)
                            _Bohrungen.Add(lBohrung)

                            ' A second drilling at the same centre is added only when requested
                            ' and when both Diameter2 and Depth2 exceed the tolerance. It uses
                            ' Depth2 unchanged even for drill-through, while passing the same
                            ' through flag.
                            If pIsWithSecondBohrung = True AndAlso _
                            pBearbeitungGegen.Diameter2 > AS_Static.IdentischToleranz AndAlso _
                            pBearbeitungGegen.Depth2 > AS_Static.IdentischToleranz Then

                                lBohrung = New AS_Bohrung(New AS_Point2d(lEbenenlocalX, lEbenenlocalY), _
                                                                               New AS_Vector2d(1, 0), _
                                                                               pBearbeitungGegen.Diameter2, _
                                                                               pBearbeitungGegen.Depth2, _
                                                                               0.0, _
                                                                               pBearbeitungGegen.IsDrillThrough, _
                                                                               ebene, _
                                                                               pBearbeitungGegen.Priority)
                                _Bohrungen.Add(lBohrung)
                            End If

                        Case AS_BearbeitungsType.Rechtecktasche

                            Dim rechtecktiefe As Double = pBearbeitungGegen.Depth

                            Dim rvX, rvY As Double
                            rvX = 1.0 : rvY = 0.0


                            ' VektorLaengs2d derives the pocket direction from the hit point
                            ' toward (localX, localY) into rvX, rvY. If it returns False, no
                            ' pocket is added, but the function still returns True.
                            If Mathe.VektorLaengs2d(lEbenenlocalX, lEbenenlocalY, _
                                                    localX, localY, _
                                                    rvX, rvY) = True Then


                                ' The pocket is centred on the hit point, with Length and Width
                                ' from the opposing machining, angle 90.0 and middle correction.
                                Dim lRechtecktasche As New AS_RechteckTasche(New AS_Point2d(lEbenenlocalX, lEbenenlocalY), _
                                                                             New AS_Vector2d(rvX, rvY), _
                                                                            pBearbeitungGegen.Length, _
                                                                            pBearbeitungGegen.Width, _
                                                                            rechtecktiefe, _
                                                                            90.0, _
                                                                            pBearbeitungGegen.IsDrillThrough, _
                                                                            ebene, _
                                                                            AS_RechteckTasche.AS_Korrektur.Middle, _
                                                                            pBearbeitungGegen.Priority)

                                _RechteckTaschen.Add(lRechtecktasche)

                            End If

                        Case AS_BearbeitungsType.Saegeschnitt

                            Dim lSaegeSchnittobertiefe As Double = pBearbeitungGegen.Depth

                            Dim rvX, rvY As Double
                            rvX = 1.0 : rvY = 0.0
                            Dim lsagekorrektur As AS_SaegeSchnitt.AS_Korrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                            ' KorrekturTyp values other than 0, 1 and 2 keep the Middle default.
                            Select Case pBearbeitungGegen.KorrekturTyp
                                Case 0 ' Mitte
                                    lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                                Case 1 ' Rechts
                                    lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Right
                                Case 2 ' Links
                                    lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Left
                            End Select

                            If Mathe.VektorLaengs2d(lEbenenlocalX, lEbenenlocalY, _
                       localX, localY, _
                       rvX, rvY) = True Then


                                ' The cut is centred on the hit point, with its ends half of
                                ' Length along the direction on either side. Example: centre (100,
                                ' 50), Length 40, direction (0, 1) gives a start at (100, 70) and
                                ' an end at (100, 30).
                                Dim lSaegeSchnitt As New AS_SaegeSchnitt _
                                (New AS_Point2d(lEbenenlocalX + pBearbeitungGegen.Length / 2 * rvX, lEbenenlocalY + pBearbeitungGegen.Length / 2 * rvY), _
                                New AS_Point2d(lEbenenlocalX - pBearbeitungGegen.Length / 2 * rvX, lEbenenlocalY - pBearbeitungGegen.Length / 2 * rvY), _
                                lSaegeSchnittobertiefe, _
                                pBearbeitungGegen.Width, _
                                0.0, _
                                ebene, _
                                AS_SaegeSchnitt.AS_SaegeEndTyp.ObenBuendig, _
                                False, _
                                lsagekorrektur, _
                                pBearbeitungGegen.Priority)

                                _Saegeschnitte.Add(lSaegeSchnitt)

                            End If


                        Case AS_BearbeitungsType.Fraesung

                            Dim lFraeslineDepth As Double = pBearbeitungGegen.Depth

                            Dim rvX, rvY As Double
                            rvX = 1.0 : rvY = 0.0
                            Dim lsagekorrektur As AS_SaegeSchnitt.AS_Korrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                            Select Case pBearbeitungGegen.KorrekturTyp
                                Case 0 ' Mitte
                                    lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                                Case 1 ' Rechts
                                    lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Right
                                Case 2 ' Links
                                    lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Left
                            End Select

                            Dim lTyp As AS_FraesLinie.AS_FraeslineType = AS_FraesLinie.AS_FraeslineType.Schrupper
                            ' FraesTyp values not listed here keep the Schrupper default.
                            Select Case pBearbeitungGegen.FraesTyp
                                Case 0 ' Schruppen
                                    lTyp = AS_FraesLinie.AS_FraeslineType.Schrupper
                                Case 1 ' schlichten
                                    lTyp = AS_FraesLinie.AS_FraeslineType.Schlichter
                                Case 20 ' Verrunden_Oben
                                    lTyp = AS_FraesLinie.AS_FraeslineType.Verrunden_Oben
                                Case 21 ' Verrunden_Unten
                                    lTyp = AS_FraesLinie.AS_FraeslineType.Verrunden_Unten
                                Case 30 ' Fase_Oben
                                    lTyp = AS_FraesLinie.AS_FraeslineType.Fase_Oben
                                Case 31 ' Fase_Unten
                                    lTyp = AS_FraesLinie.AS_FraeslineType.Fase_Unten
                                Case 40 ' Profil_Oben
                                    lTyp = AS_FraesLinie.AS_FraeslineType.Profil_Oben
                                Case 41 ' Profil_Unten
                                    lTyp = AS_FraesLinie.AS_FraeslineType.Profil_Unten
                            End Select

                            If Mathe.VektorLaengs2d(lEbenenlocalX, lEbenenlocalY, _
                                                    localX, localY, _
                                                                   rvX, rvY) = True Then

                                ' The milling path is a two-knot polyline with the same ends as
                                ' the saw cut. Createpolyline is called after both knots are added
                                ' and before the polyline goes to AS_FraesLinie.
                                Dim lpolylineBiset As New AS_BisetPolyline
                                Dim lKnot1 As New AS_BisetKnot(lEbenenlocalX + pBearbeitungGegen.Length / 2 * rvX, lEbenenlocalY + pBearbeitungGegen.Length / 2 * rvY, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                lpolylineBiset.Add(lKnot1)
                                Dim lKnot2 As New AS_BisetKnot(lEbenenlocalX - pBearbeitungGegen.Length / 2 * rvX, lEbenenlocalY - pBearbeitungGegen.Length / 2 * rvY, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                lpolylineBiset.Add(lKnot2)
                                lpolylineBiset.Createpolyline()

                                Dim lFraesungs As New AS_FraesLinie(lpolylineBiset, _
                                                                       pBearbeitungGegen.Width, _
                                                                       New AS_Vector2d(1, 0), _
                                                                       lFraeslineDepth, _
                                                                       0.0, _
                                                                       ebene, _
                                                                       lsagekorrektur, _
                                                                       False, _
                                                             GetEintauchTyp(pBearbeitungGegen.FraesEinfahrTyp), _
                                    GetEintauchTyp(pBearbeitungGegen.FraesAusfahrTyp), _
                                                                       pBearbeitungGegen.Priority, _
                                                                       New AS_Point2d(0, 0))
                                ' ToolIndex and the milling type are not constructor arguments
                                ' here, so they are set on the new object before it is added to
                                ' _Fraesungen.
                                lFraesungs.ToolIndex = pBearbeitungGegen.ToolIndex
                                lFraesungs.FraeslineType = lTyp
                                _Fraesungen.Add(lFraesungs)

                            End If

                        Case AS_BearbeitungsType.TestLoch

                            ' A test hole is built like the rectangular pocket, but only when
                            ' IsEnabled is set and never as drill-through.
                            If pBearbeitungGegen.IsEnabled = True Then
                                Dim rechtecktiefe As Double = pBearbeitungGegen.Depth

                                Dim rvX, rvY As Double
                                rvX = 1.0 : rvY = 0.0

                                If Mathe.VektorLaengs2d(lEbenenlocalX, lEbenenlocalY, _
                           localX, localY, _
                           rvX, rvY) = True Then


                                    Dim lRechtecktasche As New AS_RechteckTasche(New AS_Point2d(lEbenenlocalX, lEbenenlocalY), _
                                                                              New AS_Vector2d(rvX, rvY), _
                                                                             pBearbeitungGegen.Length, _
                                                                             pBearbeitungGegen.Width, _
                                                                             rechtecktiefe, _
                                                                             90.0, _
                                                                             False, _
                                                                             ebene, _
                                                                             AS_RechteckTasche.AS_Korrektur.Middle, _
                                                                             pBearbeitungGegen.Priority)

                                    _RechteckTaschen.Add(lRechtecktasche)

                                End If
                            End If

                    End Select
                End If

                Return True
            End If


        Else

            ' --- Aussenbereich umrandung ----


            Dim ueberlappungsabstand As Double = AS_Static.BohrungWaagrechtEndSafetyDistance
            Dim lEbenenLocalZ As Double

            ' Dot product of the machining axis with the plate normal. A value near zero means the
            ' axis lies in the plate plane, as for a horizontal drilling into an end face. Any
            ' other axis skips the edge path, and the function returns False.
            lEbenenLocalZ = lBearbVector.X * lKoord.VektorZ_X + _
                            lBearbVector.Y * lKoord.VektorZ_Y + _
                            lBearbVector.Z * lKoord.VektorZ_Z

            If Abs(lEbenenLocalZ) < AS_Static.MatheParallelToleranz Then

                Dim ebenenlocal As Double
                ' Depth of the machining origin below lEbenenPoint along plate Z. It must lie
                ' within the plate thickness widened by the rim tolerance t on both sides.
                ' Example: _Staerke 19 accepts values between -19 - t and t, exclusive.
                ebenenlocal = (lBearbPoint.X - lEbenenPoint.X) * lKoord.VektorZ_X + _
                                (lBearbPoint.Y - lEbenenPoint.Y) * lKoord.VektorZ_Y + _
                                (lBearbPoint.Z - lEbenenPoint.Z) * lKoord.VektorZ_Z


                If ebenenlocal < AS_Static.BohrungWaagrechtRecieveWaagrechteBohrungStaerkeRandToleranz AndAlso ebenenlocal > -_Staerke - AS_Static.BohrungWaagrechtRecieveWaagrechteBohrungStaerkeRandToleranz Then

                    ' The machining direction expressed in plate X/Y. It selects the end faces and
                    ' later becomes the direction of the side plane.
                    Dim localvectorUmfassungx As Double = lBearbVector.X * lKoord.VektorX_X + _
                                                         lBearbVector.Y * lKoord.VektorX_Y + _
                                                         lBearbVector.Z * lKoord.VektorX_Z
                    Dim localvectorUmfassungy As Double = lBearbVector.X * lKoord.VektorY_X + _
                                                         lBearbVector.Y * lKoord.VektorY_Y + _
                                                         lBearbVector.Z * lKoord.VektorY_Z

                    Dim linien As ArrayList

                    ' GetStirnseiten returns contour segment indices for this direction, read
                    ' below with CInt. An empty list skips the edge test, and the function returns
                    ' False.
                    linien = _Umriss.GetStirnseiten(New AS_Vector2d(localvectorUmfassungx, localvectorUmfassungy))

                    If linien.Count > 0 Then


                        ' The origin's plate X/Y is computed here, before lBearbPoint is
                        ' overwritten by pVektorpoint below.
                        Dim localpointx As Double = (lBearbPoint.X - lKoord.Origin_X) * lKoord.VektorX_X + _
                                                               (lBearbPoint.Y - lKoord.Origin_Y) * lKoord.VektorX_Y + _
                                                               (lBearbPoint.Z - lKoord.Origin_Z) * lKoord.VektorX_Z

                        Dim localpointy As Double = (lBearbPoint.X - lKoord.Origin_X) * lKoord.VektorY_X + _
                                                               (lBearbPoint.Y - lKoord.Origin_Y) * lKoord.VektorY_Y + _
                                                               (lBearbPoint.Z - lKoord.Origin_Z) * lKoord.VektorY_Z

                        Dim lekpx As Double = 0.0
                        Dim lekpy As Double = 0.0
                        Dim lbearbeitungebene As Double = 0.0

                        ' For every type except Bohrung, lBearbPoint is replaced by pVektorpoint,
                        ' giving its plate X/Y (lekpx, lekpy) and its depth lbearbeitungebene.
                        ' ebenenlocal and localpointx/y still refer to the machining origin.
                        Select Case pBearbeitungsType
                            Case AS_BearbeitungsType.Bohrung


                            Case Else
                                lBearbPoint = New AS_Point3d(pVektorpoint.X, pVektorpoint.Y, pVektorpoint.Z)
                                lekpx = (lBearbPoint.X - lKoord.Origin_X) * lKoord.VektorX_X + _
                                                       (lBearbPoint.Y - lKoord.Origin_Y) * lKoord.VektorX_Y + _
                                                       (lBearbPoint.Z - lKoord.Origin_Z) * lKoord.VektorX_Z

                                lekpy = (lBearbPoint.X - lKoord.Origin_X) * lKoord.VektorY_X + _
                                                       (lBearbPoint.Y - lKoord.Origin_Y) * lKoord.VektorY_Y + _
                                                       (lBearbPoint.Z - lKoord.Origin_Z) * lKoord.VektorY_Z


                                lbearbeitungebene = (lBearbPoint.X - lEbenenPoint.X) * lKoord.VektorZ_X + _
                            (lBearbPoint.Y - lEbenenPoint.Y) * lKoord.VektorZ_Y + _
                            (lBearbPoint.Z - lEbenenPoint.Z) * lKoord.VektorZ_Z
                        End Select

                        Dim l As Integer = 0
                        Dim lIndex As Integer

                        ' Candidate segments are tested in list order. The first one that passes
                        ' every test sets the overlap, may add machinings and returns True, so
                        ' later segments are never considered.
                        For lIndex = 0 To linien.Count - 1
                            l = CInt(linien(lIndex))
                            Dim knotv As AS_BisetKnot = _Umriss.Knot(l)
                            Dim knotn As AS_BisetKnot = _Umriss.KnotNext(l)

                            ' knotn is only checked for Nothing. The segment's start, direction
                            ' nvX/nvY and length come from knotv.
                            If knotv Is Nothing = False AndAlso knotn Is Nothing = False Then

                                Dim erg1, erg2, erg3 As Double
                                Dim erg4 As Double
                                erg1 = 0.0
                                erg2 = 0.0
                                ' Intersects the segment line with the machining axis line in
                                ' plate X/Y and writes the point to erg1, erg2. If no intersection
                                ' is found, the segment is skipped.
                                If Mathe.KreuzungsPunkt2d(knotv.X, knotv.Y, knotv.nvX, knotv.nvY, _
                                                          localpointx, localpointy, _
                                                          localvectorUmfassungx, localvectorUmfassungy, _
                                                          erg1, erg2) = True Then


                                    ' erg3 is TransformBy of the machining origin against the
                                    ' knot, using the segment direction turned by 90 degrees. It
                                    ' must lie between -IdentischToleranz and
                                    ' BohrungMaxUeberlappung plus IdentischToleranz, and it
                                    ' becomes the reported overlap.
                                    erg3 = Mathe.TransformBy(knotv.X, knotv.Y, -knotv.nvY, knotv.nvX, _
                                                             localpointx, localpointy)

                                    If erg3 > -AS_Static.IdentischToleranz AndAlso erg3 < AS_Static.BohrungMaxUeberlappung + AS_Static.IdentischToleranz Then

                                        ' erg4 is the intersection's position along the segment
                                        ' direction. It must lie strictly between 0 and Laenge.
                                        ' Example: with Laenge 600, values of 0 and 600 are
                                        ' rejected and 300 is accepted.
                                        erg4 = Mathe.TransformBy(knotv.X, knotv.Y, _
                                                                 knotv.nvX, knotv.nvY, _
                                                                 erg1, erg2)

                                        If erg4 > 0.0 AndAlso erg4 < knotv.Laenge Then

                                            ' Überlappung setzen um später zu vergleichen


                                            pUeberlappung = erg3
                                            Dim lBohrung As AS_Bohrung


                                            If pIsPreView = False Then

                                                ' A side plane is placed at the edge intersection
                                                ' and faces the machining direction. Machinings on
                                                ' it are placed at X 0.0 and Y ebenenlocal, the
                                                ' origin's depth in the plate.
                                                Dim ebene As AS_PlattenEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, _
                                                                                                   New AS_Point2d(erg1, erg2), _
                                                                                                   New AS_Vector2d(localvectorUmfassungx, localvectorUmfassungy), _
                                                                                                   90.0)


                                                Select Case pBearbeitungsType

                                                    Case AS_BearbeitungsType.Bohrung


                                                        ' Edge drillings use Depth as given and are never
                                                        ' drill-through. The second drilling follows the
                                                        ' same Diameter2/Depth2 rule as on the face path.
                                                        lBohrung = New AS_Bohrung(New AS_Point2d(0.0, ebenenlocal), _
                                                                                                New AS_Vector2d(1, 0), _
                                                                                                pBearbeitungGegen.Diameter, _
                                                                                                pBearbeitungGegen.Depth, _
                                                                                                0.0, _
                                                                                                False, _
                                                                                                ebene, _
                                                                                                pBearbeitungGegen.Priority)
                                                        _Bohrungen.Add(lBohrung)

                                                        If pIsWithSecondBohrung = True AndAlso _
                                                        pBearbeitungGegen.Diameter2 > AS_Static.IdentischToleranz AndAlso _
                                                        pBearbeitungGegen.Depth2 > AS_Static.IdentischToleranz Then

                                                            lBohrung = New AS_Bohrung(New AS_Point2d(0.0, ebenenlocal), _
                                                                                           New AS_Vector2d(1, 0), _
                                                                                           pBearbeitungGegen.Diameter2, _
                                                                                           pBearbeitungGegen.Depth2, _
                                                                                           0.0, _
                                                                                           False, _
                                                                                           ebene, _
                                                                                           pBearbeitungGegen.Priority)
                                                            _Bohrungen.Add(lBohrung)
                                                        End If




                                                    Case AS_BearbeitungsType.Rechtecktasche

                                                        Dim rechtecktiefe As Double = pBearbeitungGegen.Depth

                                                        Dim rvX, rvY As Double
                                                        rvX = 1.0 : rvY = 0.0

                                                        ' To get a direction, the axis through pVektorpoint
                                                        ' is intersected with the same segment. This
                                                        ' overwrites erg1/erg2, but ebene already holds the
                                                        ' earlier values. ergerg is that point's position
                                                        ' along the segment.
                                                        If Mathe.KreuzungsPunkt2d(knotv.X, knotv.Y, _
                                                                                  knotv.nvX, knotv.nvY, _
                                                                                  lekpx, lekpy, _
                                                                                  localvectorUmfassungx, localvectorUmfassungy, _
                                                                                  erg1, erg2) = True Then

                                                            Dim ergerg As Double = Mathe.TransformBy(knotv.X, knotv.Y, _
                                                                                                     knotv.nvX, knotv.nvY, _
                                                                                                     erg1, erg2)


                                                            ' The direction runs from (erg4, ebenenlocal) to
                                                            ' (ergerg, lbearbeitungebene). Example: erg4 300,
                                                            ' ergerg 340 and both depths -9.5 give points that
                                                            ' differ by (40, 0). If VektorLaengs2d fails,
                                                            ' nothing is added, but True is still returned.
                                                            If Mathe.VektorLaengs2d(erg4, ebenenlocal, _
                                                                                    ergerg, lbearbeitungebene, _
                                                                                       rvX, rvY) = True Then


                                                                Dim lRechtecktasche As New AS_RechteckTasche(New AS_Point2d(0.0, ebenenlocal), _
                                                                                                             New AS_Vector2d(rvX, rvY), _
                                                                                                            pBearbeitungGegen.Length, _
                                                                                                            pBearbeitungGegen.Width, _
                                                                                                            rechtecktiefe, _
                                                                                                            90.0, _
                                                                                                            False, _
                                                                                                            ebene, _
                                                                                                            AS_RechteckTasche.AS_Korrektur.Middle, _
                                                                                                            pBearbeitungGegen.Priority)

                                                                _RechteckTaschen.Add(lRechtecktasche)

                                                            End If
                                                        End If

                                                    Case AS_BearbeitungsType.Saegeschnitt

                                                        Dim lSaegeSchnittobertiefe As Double = pBearbeitungGegen.Depth

                                                        Dim rvX, rvY As Double
                                                        rvX = 1.0 : rvY = 0.0
                                                        Dim lsagekorrektur As AS_SaegeSchnitt.AS_Korrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                                                        Select Case pBearbeitungGegen.KorrekturTyp
                                                            Case 0 ' Mitte
                                                                lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                                                            Case 1 ' Rechts
                                                                lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Right
                                                            Case 2 ' Links
                                                                lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Left
                                                        End Select

                                                        If Mathe.KreuzungsPunkt2d(knotv.X, knotv.Y, _
                                           knotv.nvX, knotv.nvY, _
                                           lekpx, lekpy, _
                                           localvectorUmfassungx, localvectorUmfassungy, _
                                           erg1, erg2) = True Then

                                                            Dim ergerg As Double = Mathe.TransformBy(knotv.X, knotv.Y, _
                                                                                                     knotv.nvX, knotv.nvY, _
                                                                                                     erg1, erg2)


                                                            If Mathe.VektorLaengs2d(erg4, ebenenlocal, _
                                                                                   ergerg, lbearbeitungebene, _
                                                                                       rvX, rvY) = True Then

                                                                ' The edge cut has its ends half of Length on either
                                                                ' side of (0.0, ebenenlocal) along the derived
                                                                ' direction.
                                                                Dim lSaegeSchnitt As New AS_SaegeSchnitt _
                                                                (New AS_Point2d(0.0 + pBearbeitungGegen.Length / 2 * rvX, ebenenlocal + pBearbeitungGegen.Length / 2 * rvY), _
                                                                New AS_Point2d(0.0 - pBearbeitungGegen.Length / 2 * rvX, ebenenlocal - pBearbeitungGegen.Length / 2 * rvY), _
                                                                lSaegeSchnittobertiefe, _
                                                                pBearbeitungGegen.Width, _
                                                                0.0, _
                                                                ebene, _
                                                                AS_SaegeSchnitt.AS_SaegeEndTyp.ObenBuendig, _
                                                                False, _
                                                                lsagekorrektur, _
                                                                pBearbeitungGegen.Priority)

                                                                _Saegeschnitte.Add(lSaegeSchnitt)

                                                            End If
                                                        End If

                                                    Case AS_BearbeitungsType.Fraesung

                                                        Dim lFraeslineDepth As Double = pBearbeitungGegen.Depth

                                                        Dim rvX, rvY As Double
                                                        rvX = 1.0 : rvY = 0.0
                                                        Dim lsagekorrektur As AS_SaegeSchnitt.AS_Korrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                                                        Select Case pBearbeitungGegen.KorrekturTyp
                                                            Case 0 ' Mitte
                                                                lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                                                            Case 1 ' Rechts
                                                                lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Right
                                                            Case 2 ' Links
                                                                lsagekorrektur = AS_SaegeSchnitt.AS_Korrektur.Left
                                                        End Select

                                                        Dim lTyp As AS_FraesLinie.AS_FraeslineType = AS_FraesLinie.AS_FraeslineType.Schrupper
                                                        Select Case pBearbeitungGegen.FraesTyp
                                                            Case 0 ' Schruppen
                                                                lTyp = AS_FraesLinie.AS_FraeslineType.Schrupper
                                                            Case 1 ' schlichten
                                                                lTyp = AS_FraesLinie.AS_FraeslineType.Schlichter
                                                            Case 20 ' Verrunden_Oben
                                                                lTyp = AS_FraesLinie.AS_FraeslineType.Verrunden_Oben
                                                            Case 21 ' Verrunden_Unten
                                                                lTyp = AS_FraesLinie.AS_FraeslineType.Verrunden_Unten
                                                            Case 30 ' Fase_Oben
                                                                lTyp = AS_FraesLinie.AS_FraeslineType.Fase_Oben
                                                            Case 31 ' Fase_Unten
                                                                lTyp = AS_FraesLinie.AS_FraeslineType.Fase_Unten
                                                            Case 40 ' Profil_Oben
                                                                lTyp = AS_FraesLinie.AS_FraeslineType.Profil_Oben
                                                            Case 41 ' Profil_Unten
                                                                lTyp = AS_FraesLinie.AS_FraeslineType.Profil_Unten
                                                        End Select

                                                        If Mathe.KreuzungsPunkt2d(knotv.X, knotv.Y, _
                                           knotv.nvX, knotv.nvY, _
                                           lekpx, lekpy, _
                                           localvectorUmfassungx, localvectorUmfassungy, _
                                           erg1, erg2) = True Then

                                                            Dim ergerg As Double = Mathe.TransformBy(knotv.X, knotv.Y, _
                                                                                                     knotv.nvX, knotv.nvY, _
                                                                                                     erg1, erg2)


                                                            If Mathe.VektorLaengs2d(erg4, ebenenlocal, _
                                                                                   ergerg, lbearbeitungebene, _
                                                                                       rvX, rvY) = True Then

                                                                Dim lpolylineBiset As New AS_BisetPolyline
                                                                ' The edge milling path uses the same two ends as
                                                                ' the edge saw cut, centred on (0.0, ebenenlocal).
                                                                Dim lKnot1 As New AS_BisetKnot(0.0 + pBearbeitungGegen.Length / 2 * rvX, ebenenlocal + pBearbeitungGegen.Length / 2 * rvY, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                                                lpolylineBiset.Add(lKnot1)
                                                                Dim lKnot2 As New AS_BisetKnot(0.0 - pBearbeitungGegen.Length / 2 * rvX, ebenenlocal - pBearbeitungGegen.Length / 2 * rvY, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                                                lpolylineBiset.Add(lKnot2)
                                                                lpolylineBiset.Createpolyline()

                                                                Dim lFraesungs As New AS_FraesLinie(lpolylineBiset, _
                                                                                                       pBearbeitungGegen.Width, _
                                                                                                       New AS_Vector2d(1, 0), _
                                                                                                       lFraeslineDepth, _
                                                                                                       0.0, _
                                                                                                       ebene, _
                                                                                                       lsagekorrektur, _
                                                                                                       False, _
                                                                             GetEintauchTyp(pBearbeitungGegen.FraesEinfahrTyp), _
                    GetEintauchTyp(pBearbeitungGegen.FraesAusfahrTyp), _
                                                                                                         pBearbeitungGegen.Priority, _
                                                                                                         New AS_Point2d(0, 0))
                                                                lFraesungs.ToolIndex = pBearbeitungGegen.ToolIndex
                                                                lFraesungs.FraeslineType = lTyp
                                                                _Fraesungen.Add(lFraesungs)

                                                            End If
                                                        End If

                                                    Case AS_BearbeitungsType.TestLoch

                                                        ' The edge test hole is added only when enabled, and
                                                        ' is built like the edge rectangular pocket.
                                                        If pBearbeitungGegen.IsEnabled = True Then
                                                            Dim rechtecktiefe As Double = pBearbeitungGegen.Depth

                                                            Dim rvX, rvY As Double
                                                            rvX = 1.0 : rvY = 0.0

                                                            If Mathe.KreuzungsPunkt2d(knotv.X, knotv.Y, _
                                               knotv.nvX, knotv.nvY, _
                                               lekpx, lekpy, _
                                               localvectorUmfassungx, localvectorUmfassungy, _
                                               erg1, erg2) = True Then

                                                                Dim ergerg As Double = Mathe.TransformBy(knotv.X, knotv.Y, _
                                                                                                         knotv.nvX, knotv.nvY, _
                                                                                                         erg1, erg2)


                                                                If Mathe.VektorLaengs2d(erg4, ebenenlocal, _
                                                                                        ergerg, lbearbeitungebene, _
                                                                                           rvX, rvY) = True Then


                                                                    Dim lRechtecktasche As New AS_RechteckTasche(New AS_Point2d(0.0, ebenenlocal), _
                                                                                                                 New AS_Vector2d(rvX, rvY), _
                                                                                                                pBearbeitungGegen.Length, _
                                                                                                                pBearbeitungGegen.Width, _
                                                                                                                rechtecktiefe, _
                                                                                                                90.0, _
                                                                                                                False, _
                                                                                                                ebene, _
                                                                                                                AS_RechteckTasche.AS_Korrektur.Middle, _
                                                                                                                pBearbeitungGegen.Priority)

                                                                    _RechteckTaschen.Add(lRechtecktasche)

                                                                End If
                                                            End If
                                                        End If

                                                    ' Tenons are created only on the edge path; on the
                                                    ' face path they add nothing.
                                                    Case AS_BearbeitungsType.Zapfen

                                                        Dim zapfentiefe As Double = pBearbeitungGegen.Depth

                                                        Dim rvX, rvY As Double
                                                        rvX = 1.0 : rvY = 0.0

                                                        If Mathe.KreuzungsPunkt2d(knotv.X, knotv.Y, _
                                           knotv.nvX, knotv.nvY, _
                                           lekpx, lekpy, _
                                           localvectorUmfassungx, localvectorUmfassungy, _
                                           erg1, erg2) = True Then

                                                            Dim ergerg As Double = Mathe.TransformBy(knotv.X, knotv.Y, _
                                                                                                     knotv.nvX, knotv.nvY, _
                                                                                                     erg1, erg2)


                                                            If Mathe.VektorLaengs2d(erg4, ebenenlocal, _
                                                                                    ergerg, lbearbeitungebene, _
                                                                                       rvX, rvY) = True Then

                                                                ' The side plane is rebuilt at the machining origin
                                                                ' in plate X/Y with the reversed machining
                                                                ' direction, and SetMitteUnten is applied before the
                                                                ' tenon is placed on it.
                                                                ebene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, _
                                                                                                                  New AS_Point2d(localpointx, localpointy), _
                                                                                                                  New AS_Vector2d(-localvectorUmfassungx, -localvectorUmfassungy), _
                                                                                                                  90.0)

                                                                ebene.SetMitteUnten(True, False)
                                                                ' The tenon sits at half the thickness below the
                                                                ' plane origin and is as thick as the plate.
                                                                ' Example: _Staerke 19 gives a height of -9.5 and a
                                                                ' thickness of 19.
                                                                Dim zapfenhoehe As Double = -1 * _Staerke / 2

                                                                Dim lZapfen As AS_Zapfen

                                                                Dim zapfendicke As Double = _Staerke

                                                                lZapfen = New AS_Zapfen(New AS_Point2d(0.0, zapfenhoehe), _
                                                                                        New AS_Vector2d(rvX, rvY), _
                                                                                        pBearbeitungGegen.Length, _
                                                                                        zapfendicke, _
                                                                                        zapfentiefe, _
                                                                                        90.0, _
                                                                                        ebene, _
                                                                                        AS_Zapfen.AS_Korrektur.Middle, _
                                                                                        True, True, _
                                                                                        pBearbeitungGegen.Priority)

                                                                ' Order matters here: offset Z is set to 0.0, and
                                                                ' then the bounding box is taken from
                                                                ' GetLocalKoordinatenZapfen for the finished tenon.
                                                                ' UpdateUmfassungslinie runs only after the tenon is
                                                                ' in _Zapfen.
                                                                lZapfen.SetOffsetZ(0.0)

                                                                Dim lNewkoord As AS_Panel.AS_ExportKoordinatenSystem = GetLocalKoordinatenZapfen(lZapfen)
                                                                lZapfen.SetBoundingbox(lNewkoord)
                                                                _Zapfen.Add(lZapfen)
                                                                Me.UpdateUmfassungslinie()


                                                            End If
                                                        End If

                                                End Select
                                            End If


                                            ' Returns True after the first accepted segment,
                                            ' whether or not the type added any machining.
                                            Return True

                                        End If
                                    End If


                                End If

                            End If


                        Next


                    End If
                End If

            End If

        End If

        ' Reached when no test passed; pUeberlappung is still 0.0 at this point.
        Return False
    End Function


#End Region

End Class
