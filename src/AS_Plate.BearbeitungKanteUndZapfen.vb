' Turns the panel's selected outline edges into edge machining: milling paths that follow the
' edges, and side Zapfen placed along an edge with matching work on neighbouring panels. Both
' functions read the outline through _Umriss by edge index and take the invert flag from the
' matching position in the parallel list. In preview mode, results go to caller-supplied lists;
' otherwise they are stored in _Fraesungen or _Zapfen. A Zapfen is created only after
' CreateGegenBearbeitung returns True for its counterpart pocket. After a stored Zapfen,
' UpdateUmfassungslinie is called.
Partial Public Class AS_Plate
    Inherits AS_Object3D


#Region "Felder"

#End Region


    ''' <summary>
    ''' Builds AS_FraesLinie paths along the rounded outline of the selected edges: once with
    ''' pBearbeitung on the top face and once with pBearbeitungGegen on the mirrored face. Returns
    ''' False only when the main machining has no usable width or depth. Otherwise it returns True,
    ''' even if no path was produced.
    ''' </summary>
    Private Function BearbeitungKanteFraesung(ByVal selectedLines As ArrayList, ByVal selectedLinesIsInvers As ArrayList, _
                                               ByVal tranformX As Double, ByVal tranformY As Double, _
                                               ByVal tranformX2 As Double, ByVal tranformY2 As Double, _
                                               ByRef pBearbeitung As AS_Panel.AS_Bearb, _
                                               ByRef pBearbeitungGegen As AS_Panel.AS_Bearb, _
                                               ByRef pBearbeitungOben As AS_Panel.AS_Bearb, _
                                               ByRef pBearbeitungUnten As AS_Panel.AS_Bearb, _
                                               pModelSpace As AS_ModelSpace, _
                                               ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, _
                                               ByRef gegenplattenIDs As ArrayList, _
                                               ByVal pIsPreView As Boolean, _
                                               ByRef preViewFraesungen As ArrayList)

        ' Only the main machining's width and depth are checked here; the Gegen pass uses its own
        ' depth and diameter further down but keeps this Width.
        Dim Width As Double = pBearbeitung.Width
        Dim Depth As Double = pBearbeitung.Depth
        Dim Length As Double = pBearbeitung.Length
        ' A width or depth below IdentischToleranz counts as zero, so nothing is built and the
        ' caller sees False.
        If Width < AS_Static.IdentischToleranz OrElse Depth < AS_Static.IdentischToleranz Then Return False

        Dim FirstZapfenOffsetX As Double = 0
        Dim LastZapfenOffsetX As Double = 0
        Dim FirstZapfenOffsetY As Double = 0
        Dim LastZapfenOffsetY As Double = 0

        Dim Zapfenlength As Double = 0
        Dim Zapfenabstand As Double = 0
        Dim ZapfenCount As Integer = 0
        Dim DrillCount As Integer = 0

        Dim Knotabstand As Double = 0
        Dim StartBohrung As Double = 0
        Dim BohrabstandMin As Double = 0
        Dim BohrabstandMax As Double = 0

        Dim Fraesung As AS_FraesLinie = Nothing
        Dim Tiefe As Double = 0
        Dim StartPolylineLength As Double = 0

        Dim FraesungenMitzZugabe As Boolean = False
        Dim BohrLineIsInvert As Boolean = False
        Dim IstEinseitig As Boolean = False
        ' Fräslinie anklicken
        Dim IsClickEinzelModus As Boolean = False
        Dim FraesUnten As Double = 0
        Dim FraesOben As Double = 0
        Dim MaxFraesLength As Double = 0
        Dim Toleranz As Double = AS_Static.MinTaschenLengthAtEcke

        Dim KomplettFraesung As Boolean = False
        Dim CurrentPolyline As AS_Polyline = Nothing
        ' Trim amounts are held as negative values, the form in which they are handed to CopyTrim;
        ' they start as the configured side offsets.
        Dim SeiteStart As Double = -pBearbSeite.StartOffset
        Dim SeiteEnd As Double = -pBearbSeite.EndOffset

        Dim firstLineIndex As Integer
        Dim Bohrline As AS_Polyline
        Dim IsFraesLine As Boolean

        ' One-sided milling applies to side type 0 away from a corner; it later trims the first
        ' and last edge to half their length.
        If pBearbSeite.WhichSeitenType = 0 AndAlso pBearbeitung.IsAtEcke = False Then IstEinseitig = True

        If pBearbeitung.IsInAnklickModus Then IsClickEinzelModus = True

        firstLineIndex = 0
        ' With side types 0 and 1, or in click mode, the selected edges are joined into one
        ' polyline and milled once at the last index. With other side types, each edge is milled
        ' on its own with its own trims.
        For SelectedIndex As Integer = 0 To selectedLines.Count - 1

            KomplettFraesung = True
            If KomplettFraesung Then
                firstLineIndex = selectedLines(SelectedIndex)
                BohrLineIsInvert = selectedLinesIsInvers(SelectedIndex)
                ' Both the knot and its successor must exist, or the edge is skipped without
                ' touching the trims or the joined polyline.
                Dim Knot As AS_BisetKnot = _Umriss.Knot(firstLineIndex)
                Dim KnotNext As AS_BisetKnot = _Umriss.KnotNext(firstLineIndex)
                If Knot IsNot Nothing AndAlso KnotNext IsNot Nothing Then
                    Bohrline = Nothing
                    ' GetRundung supplies the edge geometry as a polyline in Bohrline; when it
                    ' fails, the edge is skipped.
                    If _Umriss.GetRundung(firstLineIndex, Bohrline) = True Then
                        IsFraesLine = True

                        If pBearbSeite.WhichSeitenType = 0 OrElse _
                            pBearbSeite.WhichSeitenType = 1 OrElse _
                            IsClickEinzelModus Then

                            ' For clockwise sides, the appended pieces are added in reverse
                            ' direction and the invert flag is flipped, so start and end trims
                            ' swap roles.
                            Dim IsSameDirection As Boolean = True
                            If pBearbSeite.IsClockwise Then
                                IsSameDirection = False
                                BohrLineIsInvert = Not BohrLineIsInvert
                            End If

                            ' The first selected edge becomes the base of the joined polyline and
                            ' decides the start trim; later edges are only appended.
                            If SelectedIndex = 0 Then
                                CurrentPolyline = Bohrline
                                If IsClickEinzelModus Then
                                    ' In click mode the start trim comes from the clicked point:
                                    ' the nearest distance to the edge, plus 1.5 times
                                    ' MatheToleranz, is the search tolerance
                                    ' GetLengthByKoordinaten uses to find the length along the
                                    ' edge up to that point.
                                    Dim Mindistance As Double = Bohrline.GetMinDistance(New AS_Point2d(tranformX, tranformY))
                                    ' Example: a 500 long edge clicked 120 along, with StartOffset
                                    ' 10, gives SeiteStart = -130 when not clockwise. When
                                    ' clockwise, the same click trims the end instead: SeiteEnd =
                                    ' -500 + 120 - 10 = -390.
                                    If Bohrline.GetLengthByKoordinaten(tranformX, tranformY, Mindistance + AS_Static.MatheToleranz * 1.5, StartPolylineLength, 0, 0) Then
                                        If pBearbSeite.IsClockwise Then
                                            SeiteEnd = -Bohrline.Lenght + StartPolylineLength - pBearbSeite.StartOffset
                                        Else
                                            SeiteStart = -StartPolylineLength - pBearbSeite.StartOffset
                                        End If
                                    End If
                                Else

                                    ' Example: one-sided on a 400 long edge with StartOffset 5
                                    ' gives SeiteStart = -205, so milling starts at the middle of
                                    ' the edge.
                                    If IstEinseitig Then
                                        SeiteStart = -Bohrline.Lenght / 2 - pBearbSeite.StartOffset
                                    Else
                                        ' An inverted edge runs the other way, so its start takes
                                        ' the configured end offset.
                                        SeiteStart = -pBearbSeite.StartOffset
                                        If BohrLineIsInvert Then SeiteStart = -pBearbSeite.EndOffset
                                    End If
                                End If
                            Else
                                ' Each further edge is appended to the first edge's polyline
                                ' object, so Bohrline itself is replaced by the joined polyline at
                                ' the last index.
                                CurrentPolyline.AddPolyline(Bohrline, IsSameDirection)
                            End If
                            ' The end trim and the actual milling happen only at the last selected
                            ' index. Earlier indices set IsFraesLine to False and merely grow the
                            ' joined polyline.
                            If SelectedIndex = selectedLines.Count - 1 Then
                                IsFraesLine = True
                                If IsClickEinzelModus Then
                                    Dim MindistanceEnd As Double = Bohrline.GetMinDistance(New AS_Point2d(tranformX2, tranformY2))
                                    ' The second click point sets the end trim measured on the
                                    ' last edge; for clockwise sides it sets the start trim
                                    ' instead, mirroring the first click.
                                    If Bohrline.GetLengthByKoordinaten(tranformX2, tranformY2, MindistanceEnd + AS_Static.MatheToleranz * 1.5, StartPolylineLength, 0, 0) Then
                                        If pBearbSeite.IsClockwise Then
                                            SeiteStart = -StartPolylineLength - pBearbSeite.EndOffset
                                        Else
                                            SeiteEnd = -Bohrline.Lenght + StartPolylineLength - pBearbSeite.EndOffset
                                        End If
                                    End If
                                Else
                                    ' One-sided: the end is trimmed to half of the last edge, so
                                    ' together with the start this mills only the halves at the
                                    ' ends.
                                    If IstEinseitig Then
                                        SeiteEnd = -Bohrline.Lenght / 2 - pBearbSeite.EndOffset
                                    Else
                                        SeiteEnd = -pBearbSeite.EndOffset
                                        If BohrLineIsInvert Then SeiteEnd = -pBearbSeite.StartOffset
                                    End If
                                End If
                                ' From here on Bohrline is the joined polyline, so the length
                                ' check and CopyTrim work on the whole chain.
                                Bohrline = CurrentPolyline
                            Else
                                IsFraesLine = False
                            End If
                        Else
                            ' Separate milling per edge: each edge gets the configured offsets,
                            ' swapped when the edge is inverted.
                            SeiteStart = -pBearbSeite.StartOffset
                            SeiteEnd = -pBearbSeite.EndOffset
                            If BohrLineIsInvert Then
                                Mathe.Swap(SeiteStart, SeiteEnd)
                            End If
                        End If
                        ' StartPolylineLength is reused here as the full length of the polyline
                        ' about to be trimmed.
                        StartPolylineLength = Bohrline.Lenght

                        ' The check uses the configured offsets, not the computed trims. Example:
                        ' 500 - 10 - 10 = 480 must exceed MinTaschenLength.
                        If IsFraesLine AndAlso StartPolylineLength - pBearbSeite.EndOffset - pBearbSeite.StartOffset > AS_Static.MinTaschenLength Then
                            Dim TempCutPolyline As AS_Polyline = Nothing
                            Dim TempParallelPolyline As AS_Polyline = Nothing
                            Dim currentBearbeitung As AS_Panel.AS_Bearb = pBearbeitung
                            Dim NormalDir As Double = 1
                            ' Pass 0 uses the main machining with NormalDir 1. Pass 1 uses
                            ' pBearbeitungGegen with NormalDir -1, which mirrors every point's Y
                            ' and switches the plane to VonUnten.
                            For Pass As Integer = 0 To 1
                                If Pass <> 0 Then
                                    currentBearbeitung = pBearbeitungGegen
                                    NormalDir = -1
                                End If
                                ' A pass is skipped when its machining is disabled or CopyTrim
                                ' cannot produce the trimmed polyline.
                                If currentBearbeitung.IsEnabled AndAlso Bohrline.CopyTrim(TempCutPolyline, SeiteStart, SeiteEnd, 0, False) Then

                                    Dim FraesType As AS_FraesLinie.AS_FraeslineType = AS_FraesLinie.AS_FraeslineType.Schrupper
                                    Dim IsVerrunden As Boolean = False
                                    Dim FraesOffsetY As Double = currentBearbeitung.OffsetX
                                    ' Codes 0 and 1 negate OffsetX for the path offset. The 20 to
                                    ' 41 codes keep its sign and mark the path as a shaping type,
                                    ' which later swaps the side correction. Any other code falls
                                    ' back to Schrupper with the offset unchanged.
                                    Select Case currentBearbeitung.FraesTyp
                                        Case 0
                                            FraesType = AS_FraesLinie.AS_FraeslineType.Schrupper
                                            FraesOffsetY = -FraesOffsetY
                                        Case 1
                                            FraesType = AS_FraesLinie.AS_FraeslineType.Schlichter
                                            FraesOffsetY = -FraesOffsetY
                                        Case 20
                                            FraesType = AS_FraesLinie.AS_FraeslineType.Verrunden_Oben
                                            IsVerrunden = True
                                        Case 21
                                            FraesType = AS_FraesLinie.AS_FraeslineType.Verrunden_Unten
                                            IsVerrunden = True
                                        Case 30
                                            FraesType = AS_FraesLinie.AS_FraeslineType.Fase_Oben
                                            IsVerrunden = True
                                        Case 31
                                            FraesType = AS_FraesLinie.AS_FraeslineType.Fase_Unten
                                            IsVerrunden = True
                                        Case 40
                                            FraesType = AS_FraesLinie.AS_FraeslineType.Profil_Oben
                                            IsVerrunden = True
                                        Case 41
                                            FraesType = AS_FraesLinie.AS_FraeslineType.Profil_Unten
                                            IsVerrunden = True
                                    End Select
                                    ' The parallel is taken at offset 0, so TempParallelPolyline
                                    ' follows the trimmed edge itself.
                                    TempCutPolyline.SetOffset(0)
                                    If TempCutPolyline.CreateParallele(TempParallelPolyline) Then
                                        ' Depth counts from the top unless FromBottom is set.
                                        ' Example: _Staerke 19 and Depth 5 give Tiefe 14.
                                        Tiefe = currentBearbeitung.Depth
                                        If currentBearbeitung.FromBottom Then
                                            Tiefe = _Staerke - currentBearbeitung.Depth
                                        End If

                                        Dim LinienPunkte As New AS_BisetPolyline
                                        Dim Korrektur As AS_SaegeSchnitt.AS_Korrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
                                        ' Counter-clockwise sides copy the vertices forward with
                                        ' correction Right, or Left on pass 1. Clockwise sides
                                        ' copy them in reverse with the opposite corrections, so
                                        ' the path runs the same way relative to the material.
                                        If pBearbSeite.IsClockwise = False Then
                                            Korrektur = AS_SaegeSchnitt.AS_Korrektur.Right

                                            If Pass = 1 Then Korrektur = AS_SaegeSchnitt.AS_Korrektur.Left

                                            Dim Vertex As AS_Vertex2d
                                            ' Knot is reused here as a scratch variable for each
                                            ' new point; the edge knot it held earlier is no
                                            ' longer needed.
                                            For i As Integer = 0 To TempParallelPolyline.Count - 1
                                                Vertex = TempParallelPolyline.Vertex(i)
                                                Knot = New AS_BisetKnot(Vertex.X, NormalDir * Vertex.Y, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                                LinienPunkte.Add(Knot, False)
                                            Next
                                        Else

                                            Korrektur = AS_SaegeSchnitt.AS_Korrektur.Left
                                            If Pass = 1 Then Korrektur = AS_SaegeSchnitt.AS_Korrektur.Right
                                            Dim Vertex As AS_Vertex2d
                                            For i As Integer = TempParallelPolyline.Count - 1 To 0 Step -1
                                                Vertex = TempParallelPolyline.Vertex(i)
                                                Knot = New AS_BisetKnot(Vertex.X, NormalDir * Vertex.Y, 0, 0, AS_BisetKnot.AS_BisetKnotType.Knick_Point)
                                                LinienPunkte.Add(Knot, False)
                                            Next

                                        End If

                                        ' Shaping types swap the side correction chosen above.
                                        If IsVerrunden Then
                                            If Korrektur = AS_SaegeSchnitt.AS_Korrektur.Right Then
                                                Korrektur = AS_SaegeSchnitt.AS_Korrektur.Left
                                            Else
                                                Korrektur = AS_SaegeSchnitt.AS_Korrektur.Right
                                            End If
                                        End If

                                        ' Both planes share origin, direction and angle; only the
                                        ' face type differs between the passes.
                                        Dim MoebelEbene As AS_PlattenEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.VonOben, New AS_Point2d(0, 0), New AS_Vector2d(1, 0), 90)
                                        If Pass = 1 Then MoebelEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.VonUnten, New AS_Point2d(0, 0), New AS_Vector2d(1, 0), 90)

                                        If Depth > AS_Static.IdentischToleranz Then
                                            LinienPunkte.Createpolyline(False, False)
                                            ' The Korrektur value is converted to the
                                            ' AS_FraesLinie enum by its underlying value. The tool
                                            ' radius is half of the pass's Diameter, while the
                                            ' path width is the main machining's Width.
                                            Fraesung = New AS_FraesLinie(LinienPunkte, Width, New AS_Vector2d(1, 0), Tiefe, 0, _
                                                                                    MoebelEbene, CType(Korrektur, AS_FraesLinie.AS_Korrektur), _
                                                                                    CDbl(currentBearbeitung.Diameter / 2), _
                                                                                    CDbl(currentBearbeitung.Depth2), CDbl(currentBearbeitung.Depth2), CDbl(currentBearbeitung.Diameter2), CDbl(currentBearbeitung.Width), _
                                                                                    CDbl(currentBearbeitung.Length), FraesType, FraesOffsetY, CDbl(currentBearbeitung.OffsetY), CDbl(currentBearbeitung.ToolIndex), _
                                                                                    False, GetEintauchTyp(currentBearbeitung.FraesEinfahrTyp), GetEintauchTyp(currentBearbeitung.FraesAusfahrTyp), _
                                                                                    currentBearbeitung.Priority, New AS_Point2d(0, 0))
                                            ' Preview paths go only to the caller's list, so the
                                            ' panel's own _Fraesungen stays unchanged.
                                            If pIsPreView Then
                                                preViewFraesungen.Add(Fraesung)
                                            Else
                                                _Fraesungen.Add(Fraesung)
                                            End If

                                        End If
                                    End If

                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Next

        ' True means the input was usable, not that any path was added.
        Return True
    End Function
    ''' <summary>
    ''' Places AS_Zapfen on the side of each selected edge, at a fixed distance or centred between
    ''' the offsets, and requests a counterpart pocket on neighbouring panels. With pIsGetZapfen the
    ''' whole run is treated as preview, so Zapfen are only collected into preViewZapfen and never
    ''' stored on the panel. Returns False only for a zero width or depth.
    ''' </summary>
    Private Function BearbeitungSeiteZapfen(ByVal selectedLines As ArrayList, ByVal selectedLinesIsInvers As ArrayList, _
                                          ByVal tranformX As Double, ByVal tranformY As Double, _
                                          ByVal tranformX2 As Double, ByVal tranformY2 As Double, _
                                          ByRef pBearbeitung As AS_Panel.AS_Bearb, _
                                          ByRef pBearbeitungGegen As AS_Panel.AS_Bearb, _
                                          ByRef pBearbeitungOben As AS_Panel.AS_Bearb, _
                                          ByRef pBearbeitungUnten As AS_Panel.AS_Bearb, _
                                          pModelSpace As AS_ModelSpace, _
                                          ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, _
                                          ByRef gegenplattenIDs As ArrayList, _
                                          ByVal pIsPreView As Boolean, _
                                          ByRef preViewZapfen As ArrayList, _
                                          ByRef pOffsetZapfen As ArrayList, _
                                          ByVal pIsGetZapfen As Boolean)

        Dim Width As Double = pBearbeitung.Width
        Dim Depth As Double = pBearbeitung.Depth
        Dim Length As Double = pBearbeitung.Length
        ' A through Zapfen spans the full panel thickness, and it is also centred in Z below.
        If pBearbeitung.IsDrillThrough Then
            Width = _Staerke
        End If
        If Width < AS_Static.IdentischToleranz OrElse Depth < AS_Static.IdentischToleranz Then Return False

        Dim IsPreView As Boolean = pIsPreView
        ' Both the local flag, passed on to CreateGegenBearbeitung, and the parameter are forced
        ' to preview, so nothing reaches _Zapfen or the neighbouring panels' stored machining.
        If pIsGetZapfen Then
            IsPreView = True
            pIsPreView = True
        End If
        Dim TempX As Double = 0
        Dim TempY As Double = 0
        Dim FirstZapfenOffsetY As Double = 0
        Dim LastZapfenOffsetY As Double = 0
        Dim offsetY As Double = 0
        Dim StartBohrung As Double = 0
        Dim DrillCount As Integer = 0
        Dim BohrungCount As Integer = 0
        Dim TempZapfenX As Double = 0
        Dim TempZapfenY As Double = 0
        Dim BohrabstandMin As Double = 0
        Dim BohrabstandMax As Double = 0
        Dim tempZapfen As AS_Zapfen = Nothing
        Dim ZapfenSeite As Double = 0
        Dim Knotabstand As Double = 0
        Dim IsGegenstueck As Boolean = False
        Dim BohrLineIsInvert As Boolean = False
        Dim offsetX As Double = 0
        Dim TiefeX As Double = 0
        Dim fixedMass As Double = 0
        Dim Toleranz As Double = AS_Static.MinTaschenLengthAtEcke
        Dim KomplettZapfen As Boolean = False
        Dim firstLineIndex As Integer = 0

        Dim Ebene As AS_PlattenEbene
        Dim ExportKoordinatensystems As AS_Panel.AS_ExportKoordinatenSystem
        Dim Offset As AS_Vertex2d
        Dim offsetRechteckTasche As AS_RechteckTasche

        ' Zapfen Bearbeitung nur 1 Durchlauf
        For SelectedIndex As Integer = 0 To selectedLines.Count - 1

            KomplettZapfen = True
            If KomplettZapfen = True Then
                firstLineIndex = selectedLines(SelectedIndex)
                BohrLineIsInvert = selectedLinesIsInvers(SelectedIndex)
                Dim Knot As AS_BisetKnot = _Umriss.Knot(firstLineIndex)
                Dim KnotNext As AS_BisetKnot = _Umriss.KnotNext(firstLineIndex)
                If Knot IsNot Nothing AndAlso KnotNext IsNot Nothing Then
                    ' The knot's nvX/nvY is used as the step direction along the edge; positions
                    ' are the knot point plus a distance times this vector.
                    TempZapfenX = Knot.nvX
                    TempZapfenY = Knot.nvY
                    ' ZapfenSeite is the Z depth of the Zapfen centre line, half the thickness by
                    ' default.
                    ZapfenSeite = _Staerke / 2
                    ' Example: _Staerke 19, OffsetZ 4 and FromBottom give 15. A width of 8 with
                    ' KorrekturTyp 1 then moves it to 19, and with type 2 to 11.
                    If pBearbSeite.IsMitteZ = False AndAlso pBearbeitung.IsDrillThrough = False Then
                        ZapfenSeite = pBearbSeite.OffsetZ

                        If pBearbeitung.FromBottom Then
                            ZapfenSeite = _Staerke - pBearbSeite.OffsetZ
                        End If

                        Select Case pBearbeitung.KorrekturTyp
                            Case 1
                                ZapfenSeite = ZapfenSeite + pBearbeitung.Width / 2
                            Case 2
                                ZapfenSeite = ZapfenSeite - pBearbeitung.Width / 2
                        End Select

                    End If

                    ' Knotabstand is the edge length; every placement is measured along it from
                    ' the knot.
                    Knotabstand = Knot.Laenge

                    TiefeX = 0
                    offsetX = 0

                    Dim offsetTabelle As New ArrayList
                    ' Fixed placement puts the centre at StartDistance, or at edge length minus
                    ' EndDistance when measured from the end, using the configured Zapfen length.
                    If pBearbSeite.IsfixedLength Then
                        If pBearbSeite.FromEnd Then
                            fixedMass = Knotabstand - pBearbSeite.EndDistance

                        Else
                            fixedMass = pBearbSeite.StartDistance
                        End If
                        Length = pBearbeitung.Length
                        ' The centre must lie far enough inside the edge that at least Toleranz of
                        ' the Zapfen overlaps it. Example: edge 600 and length 40 allow centres
                        ' strictly between -20 + Toleranz and 620 - Toleranz.
                        If fixedMass > -pBearbeitung.Length / 2 + Toleranz AndAlso fixedMass < Knotabstand + pBearbeitung.Length / 2 - Toleranz Then
                            offsetTabelle.Add(fixedMass)
                        End If
                    Else

                        ' Free placement fills the edge between the offsets. Example: edge 600
                        ' with StartOffset 50 and EndOffset 30 gives length 520, centred at 310.
                        Length = Knotabstand - pBearbSeite.EndOffset - pBearbSeite.StartOffset
                        If Length > AS_Static.MinTaschenLength Then
                            fixedMass = pBearbSeite.StartOffset + Length / 2
                            If fixedMass > -pBearbeitung.Length / 2 + Toleranz AndAlso fixedMass < Knotabstand + pBearbeitung.Length / 2 - Toleranz Then
                                offsetTabelle.Add(fixedMass)
                            End If
                        End If
                    End If

                    ' Each branch adds at most one entry, so each edge yields at most one Zapfen.
                    For i As Integer = 0 To offsetTabelle.Count - 1
                        ' In click mode, the clicked point is the position, and the computed table
                        ' distance is ignored.
                        If pBearbeitung.IsInAnklickEinzelModus Then
                            TempX = tranformX
                            TempY = tranformY
                        Else


                            offsetY = CDbl(offsetTabelle(i))
                            ' An inverted edge measures from the other end. Example: 310 on a 600
                            ' edge stays 290 from the knot.
                            If BohrLineIsInvert Then
                                offsetY = Knotabstand - offsetTabelle(i)
                            End If
                            TempX = Knot.X + offsetY * TempZapfenX
                            TempY = Knot.Y + offsetY * TempZapfenY
                        End If
                        ' The side plane's vector is the edge direction turned by 90 degrees, (-y,
                        ' x).
                        Ebene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(TempX, TempY), New AS_Vector2d(-TempZapfenY, TempZapfenX), 90)
                        ' Zapfen erzeugen
                        If Length > AS_Static.IdentischToleranz AndAlso Depth > AS_Static.IdentischToleranz Then
                            ' This first Zapfen serves for matching against pOffsetZapfen and for
                            ' the export coordinates of the counterpart; the one that is kept is
                            ' rebuilt later with the opposite plane vector.
                            tempZapfen = New AS_Zapfen(New AS_Point2d(0, -ZapfenSeite), New AS_Vector2d(1, 0), Length, Width, Depth, 90, _
                                        Ebene, AS_Zapfen.AS_Korrektur.Middle, False, False, pBearbeitung.Priority)
                            ' Offset von Gegenstueck Bearbeitung dazurechnen

                            If pIsGetZapfen = False Then

                                ' An entry matches when it sits at the same position and its
                                ' normal is opposite to this plane's vector. Only the first match
                                ' is applied.
                                For OffsetIndex As Integer = 0 To pOffsetZapfen.Count - 1
                                    Offset = pOffsetZapfen(OffsetIndex)
                                    If Mathe.Distance(tempZapfen.Ebene.Position.X, tempZapfen.Ebene.Position.Y, Offset.X, Offset.Y) < AS_Static.IdentischToleranz _
                                       AndAlso Mathe.Distance(tempZapfen.Ebene.Vektor.X, tempZapfen.Ebene.Vektor.Y, -Offset.NvX, -Offset.NvY) < AS_Static.IdentischToleranz Then
                                        ' Zapfen vergrößern
                                        offsetY = -(Offset.ParallelX - Offset.ParallelY) / 2


                                        ' The Zapfen grows by ParallelX toward the start side and
                                        ' by ParallelY toward the end side. Example: 6 and 2 move
                                        ' the centre by -2 and add 8 to the length.
                                        TempX += offsetY * TempZapfenX
                                        TempY += offsetY * TempZapfenY
                                        Length += Offset.ParallelX + Offset.ParallelY

                                        Ebene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(TempX, TempY), New AS_Vector2d(-TempZapfenY, TempZapfenX), 90)
                                        tempZapfen = New AS_Zapfen(New AS_Point2d(0, -ZapfenSeite), New AS_Vector2d(1, 0), Length, Width, Depth, 90, _
                                            Ebene, AS_Zapfen.AS_Korrektur.Middle, False, False, pBearbeitung.Priority)
                                        Exit For
                                    End If
                                Next
                            End If

                            Dim isGegenStueckEnabled As Boolean = False
                            Dim gegenstuecktdepth As Double = 0
                            Dim gegenstuecksofset As Double = 0
                            Dim gegenstuecksofset1 As Double = 0
                            Dim Position2 As AS_Point3d = Nothing
                            ' GetKoordinatenZapfen also returns the reference point in Position2,
                            ' which is shifted together with the origin below.
                            ExportKoordinatensystems = GetKoordinatenZapfen(tempZapfen, Position2)

                            Dim GegenBearbeitung As New AS_Panel.AS_Bearb
                            ' Example: Width 8 with a counterpart Width 2 and Depth2 1 gives a
                            ' pocket 11 wide, shifted 0.5 along Koordinaten.VektorZ. The pocket
                            ' length adds OffsetX on both ends.
                            GegenBearbeitung.Width = Width + pBearbeitungGegen.Width + pBearbeitungGegen.Depth2
                            GegenBearbeitung.Length = Length + pBearbeitungGegen.OffsetX * 2

                            Dim offsetRechteck As Double = (pBearbeitungGegen.Width / 2 - pBearbeitungGegen.Depth2 / 2)
                            ExportKoordinatensystems.Origin_X += offsetRechteck * Koordinaten.VektorZ.X
                            ExportKoordinatensystems.Origin_Y += offsetRechteck * Koordinaten.VektorZ.Y
                            ExportKoordinatensystems.Origin_Z += offsetRechteck * Koordinaten.VektorZ.Z
                            Position2.X += offsetRechteck * Koordinaten.VektorZ.X
                            Position2.Y += offsetRechteck * Koordinaten.VektorZ.Y
                            Position2.Z += offsetRechteck * Koordinaten.VektorZ.Z

                            ' The counterpart depth is the Zapfen depth plus the counterpart's
                            ' OffsetY.
                            GegenBearbeitung.Depth = Depth + pBearbeitungGegen.OffsetY
                            GegenBearbeitung.KorrekturTyp = pBearbeitung.KorrekturTyp
                            ' IsEnabled on the counterpart follows IsWithGegenstueck; it is passed
                            ' to CreateGegenBearbeitung together with the second-drilling flag.
                            If pBearbSeite.IsWithGegenstueck Then
                                GegenBearbeitung.IsEnabled = True
                            Else
                                GegenBearbeitung.IsEnabled = False
                            End If
                            ' The Zapfen is created only when this call returns True, so a failed
                            ' counterpart also drops the Zapfen itself.
                            If CreateGegenBearbeitung(AS_BearbeitungsType.Zapfen, ExportKoordinatensystems, Position2, GegenBearbeitung, _
                                                      gegenplattenIDs, pModelSpace, gegenstuecktdepth, IsPreView, pBearbSeite.IsWithSecondBohrung, gegenstuecksofset1) Then

                                isGegenStueckEnabled = True
                                ' Only a real preview that includes the counterpart shows the
                                ' counterpart pocket. It is built with the pocket's enlarged
                                ' dimensions on the reversed side plane.
                                If pIsPreView AndAlso pBearbSeite.IsWithGegenstueck AndAlso pIsGetZapfen = False Then
                                    gegenstuecksofset = pBearbeitungGegen.Depth
                                    Ebene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(TempX, TempY), New AS_Vector2d(TempZapfenY, -TempZapfenX), 90)
                                    offsetRechteckTasche = New AS_RechteckTasche(New AS_Point2d(0, -ZapfenSeite), New AS_Vector2d(1, 0), GegenBearbeitung.Length, GegenBearbeitung.Width, GegenBearbeitung.Depth, 90, _
                                                False, Ebene, AS_RechteckTasche.AS_Korrektur.Middle, pBearbeitung.Priority)
                                    preViewZapfen.Add(offsetRechteckTasche)
                                End If


                            End If

                            If isGegenStueckEnabled Then
                                ' The kept Zapfen faces the opposite way, (y, -x), which is the
                                ' same plane direction as the preview pocket.
                                Ebene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(TempX, TempY), New AS_Vector2d(TempZapfenY, -TempZapfenX), 90)

                                Dim MitteZ As Boolean = pBearbSeite.IsMitteZ
                                ' A through Zapfen is always centred in Z, whatever IsMitteZ says.
                                If pBearbeitung.IsDrillThrough Then
                                    MitteZ = True
                                End If
                                Ebene.SetMitteUnten(MitteZ, pBearbeitung.FromBottom)
                                tempZapfen = New AS_Zapfen(New AS_Point2d(0, -ZapfenSeite), New AS_Vector2d(1, 0), Length, Width, Depth, 90, _
                                                   Ebene, AS_Zapfen.AS_Korrektur.Middle, False, pBearbeitung.IsDrillThrough, pBearbeitung.Priority)
                                ' The Z offset is applied after SetMitteUnten, so it works on the
                                ' plane already set to centre or bottom.
                                tempZapfen.SetOffsetZ(pBearbSeite.OffsetZ)
                                If pIsPreView Then
                                    preViewZapfen.Add(tempZapfen)
                                Else
                                    ' Stored Zapfen get a bounding box from their local
                                    ' coordinates before being added. The outline is then updated
                                    ' to include them.
                                    ExportKoordinatensystems = GetLocalKoordinatenZapfen(tempZapfen)

                                    tempZapfen.SetBoundingbox(ExportKoordinatensystems)

                                    _Zapfen.Add(tempZapfen)
                                    UpdateUmfassungslinie()
                                End If

                            End If


                        End If
                    Next


                End If
            End If
        Next

        ' Returns True once the input is usable, even if no Zapfen were produced.
        Return True
    End Function

End Class
