' Creates finger-joint (Zinken) side machinings on this plate's outline edges and pairs each one
' with a matching machining on a neighbouring plate. BearbeitungSeiteZinken walks the selected
' edges and picks at most one position per edge, in the middle of the span left between the start
' and end offsets. At that position it builds a side plane and a tenon, then asks
' CreateGegenBearbeitung to find a touching plate that accepts the counterpart. The plate's own
' tenon is kept only when such a plate is found: it goes to the preview list in preview mode, and
' otherwise into _Zapfen with the outline refreshed.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Tao.OpenGl

Partial Public Class AS_Plate
    Inherits AS_Object3D

    ''' <summary>
    ''' Returns False only when the plate thickness or the machining depth is below the identity
    ''' tolerance. Otherwise it returns True, even if no edge produced a tenon.
    ''' </summary>
    Private Function BearbeitungSeiteZinken(ByVal selectedLines As ArrayList, ByVal selectedLinesIsInvers As ArrayList, ByVal tranformX As Double, ByVal tranformY As Double, ByVal tranformX2 As Double, ByVal tranformY2 As Double, ByRef pBearbeitung As AS_Panel.AS_Bearb, ByRef pBearbeitungGegen As AS_Panel.AS_Bearb, ByRef pBearbeitungOben As AS_Panel.AS_Bearb, ByRef pBearbeitungUnten As AS_Panel.AS_Bearb, ByVal pModelSpace As AS_ModelSpace, ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, ByRef gegenplattenIDs As ArrayList, ByVal pIsPreView As Boolean, ByRef preViewZapfen As ArrayList)
        ' Seitliche Bearbeitung mit Zinken

        Dim Umfangslinie As Double = _Staerke
        Dim ZapfenLaenge As Double = pBearbeitung.Depth
        Dim ZapfenBreite As Double = pBearbeitung.Length
        Dim CVariante As Integer
        ' CVariante is 0 when both the thickness and the depth are usable, and 1 when either is
        ' degenerate.
        If Umfangslinie >= AS_Static.IdentischToleranz AndAlso ZapfenLaenge >= AS_Static.IdentischToleranz Then
            CVariante = 0
        Else
            CVariante = 1
        End If


        Dim TheKnotsOffset As Double
        Dim LaufLine As Integer
        Dim laufSelected As Integer
        Dim knotIsInverse As Boolean
        Dim IsLineUsed As Boolean
        Dim x As Double
        Dim y As Double
        Dim locOrigX As Double
        Dim locOrigY As Double
        Dim locX As Double
        Dim locY As Double
        Dim x4 As Double
        Dim y4 As Double

        Dim knot1 As AS_BisetKnot
        Dim knot2 As AS_BisetKnot
        Dim nvx As Double
        Dim nvy As Double
        Dim roundAbst As Double
        Dim roundAbstErr As Double
        Dim laufAbstand As Double
        Dim Laenge As Double
        Dim Zapfen As AS_Zapfen
        Dim i As Integer
        Dim giLauf As Integer
        Dim pEbene As AS_PlattenEbene
        Dim pEbene2 As AS_PlattenEbene
        Dim exportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem
        Dim MaxTaschenLengthAtEcke As Double
        Dim LaufAbstandIsSet As Boolean
        Dim LaufLineAbstand As Integer
        Dim pUeberlappungGegen As Double
        Dim pUeberlappung As Double
        Dim pGegenbearbeitung As AS_Panel.AS_Bearb
        Dim gegenplattenThickness As Double
        Dim pVektorpoint As AS_Point3d
        Dim pgegenBearbKoordinaten As AS_Panel.AS_ExportKoordinatenSystem
        Dim pBearbeitungsType As AS_Plate.AS_BearbeitungsType

        ' Option Strict Off lets the Integer act as a condition here, so any nonzero CVariante
        ' ends the method before any geometry is built.
        If CVariante Then Return False
        x = 0
        y = 0
        nvx = 0
        nvy = 0
        laufAbstand = 0
        MaxTaschenLengthAtEcke = 0
        LaufLine = 0
        i = 0
        locOrigX = 0
        locOrigY = 0
        x4 = 0
        y4 = 0
        Zapfen = Nothing
        TheKnotsOffset = 0
        Laenge = 0
        LaufAbstandIsSet = False
        knotIsInverse = False
        locY = 0
        locX = 0
        roundAbst = 0
        ' The corner tolerance narrows the allowed window for the tenon centre at both ends of the
        ' edge.
        roundAbstErr = AS_Static.MinTaschenLengthAtEcke
        IsLineUsed = False
        LaufLineAbstand = 0

        ' Nach den günstigsten Öffnungen für die Taschen suchen
        For laufSelected = 0 To selectedLines.Count - 1
            IsLineUsed = True

            If IsLineUsed Then

                ' Each selected entry is an index into the outline. The edge runs from the knot at
                ' that index to the next knot, and the parallel list says whether the edge is used
                ' reversed.
                LaufLineAbstand = CInt(selectedLines.Item(laufSelected))
                knotIsInverse = CBool(selectedLinesIsInvers.Item(laufSelected))
                knot1 = CType(_Umriss.Knot(LaufLineAbstand), AS_BisetKnot)
                knot2 = CType(_Umriss.KnotNext(LaufLineAbstand), AS_BisetKnot)

                If Not (knot1 Is Nothing OrElse knot2 Is Nothing) Then
                    locOrigX = knot1.nvX
                    locOrigY = knot1.nvY

                    ' The tenon is centred across the plate thickness, so its local origin sits
                    ' half a thickness below the plane point.
                    TheKnotsOffset = _Staerke / 2

                    Laenge = knot1.Laenge
                    locX = 0
                    locY = 0

                    Dim myListLaufAbstand As New ArrayList

                    ' Example: an edge of 600 with StartOffset 50 and EndOffset 30 leaves a tenon
                    ' width of 520. Its centre then lies at 50 + 260 = 310 from knot1.
                    ZapfenBreite = Laenge - pBearbSeite.EndOffset - pBearbSeite.StartOffset

                    If ZapfenBreite > AS_Static.MinTaschenLength Then
                        roundAbst = pBearbSeite.StartOffset + ZapfenBreite / 2

                        ' The centre is accepted only if it lies within half the machining length
                        ' beyond either edge end, shrunk by the corner tolerance. Otherwise the
                        ' edge gets no tenon.
                        If roundAbst > -pBearbeitung.Length / 2 + roundAbstErr AndAlso roundAbst < Laenge + pBearbeitung.Length / 2 - roundAbstErr Then
                            myListLaufAbstand.Add(roundAbst)
                        End If
                    End If

                    For giLauf = 0 To myListLaufAbstand.Count - 1
                        ' In single-click mode the transformed click point replaces the computed
                        ' edge position.
                        If pBearbeitung.IsInAnklickEinzelModus Then
                            x = tranformX
                            y = tranformY
                        Else
                            laufAbstand = CDbl(myListLaufAbstand.Item(giLauf))
                            ' A reversed edge measures from the far end, so the example centre of
                            ' 310 on a 600 edge becomes 290.
                            If knotIsInverse Then laufAbstand = Laenge - myListLaufAbstand.Item(giLauf)
                            x = knot1.X + laufAbstand * locOrigX
                            y = knot1.Y + laufAbstand * locOrigY
                        End If

                        ' The plane normal is the edge direction rotated by a quarter turn.
                        pEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(x, y), _
                        New AS_Vector2d(-locOrigY, locOrigX), 90)


                        If ZapfenBreite > AS_Static.IdentischToleranz AndAlso ZapfenLaenge > AS_Static.IdentischToleranz Then
                            ' This first tenon is used only to derive the export coordinates for
                            ' the counterpart; it is replaced before anything is stored.
                            Zapfen = New AS_Zapfen(New AS_Point2d(0, -TheKnotsOffset), New AS_Vector2d(1, 0), ZapfenBreite, Umfangslinie, ZapfenLaenge, 90, pEbene, _
                                                   AS_Zapfen.AS_Korrektur.Middle, True, False, pBearbeitung.Priority)

                            Dim isThereGegenBearbeitung As Boolean = False
                            pUeberlappungGegen = 0
                            gegenplattenThickness = 0
                            pUeberlappung = 0
                            pVektorpoint = Nothing
                            pgegenBearbKoordinaten = GetKoordinatenZapfen(Zapfen, pVektorpoint)
                            pGegenbearbeitung = New AS_Panel.AS_Bearb
                            ' Die Gegenbearbeitung muß der Originalen GeometrieInfoVerking entsprechen, deshalb die speziellen Checks:
                            pGegenbearbeitung.Width = pBearbeitungGegen.Width
                            ' Each counterpart dimension below tolerance falls back to this
                            ' plate's own value: thickness for width, tenon width for length, and
                            ' tenon depth for depth.
                            If pGegenbearbeitung.Width < AS_Static.IdentischToleranz Then pGegenbearbeitung.Width = CSng(Umfangslinie)

                            pGegenbearbeitung.Length = pBearbeitungGegen.Length
                            If pGegenbearbeitung.Length < AS_Static.IdentischToleranz Then pGegenbearbeitung.Length = CSng(ZapfenBreite)

                            pGegenbearbeitung.Depth = pBearbeitungGegen.Depth
                            If pGegenbearbeitung.Depth < AS_Static.IdentischToleranz Then pGegenbearbeitung.Depth = CSng(ZapfenLaenge)

                            pGegenbearbeitung.KorrekturTyp = pBearbeitung.KorrekturTyp

                            pBearbeitungsType = AS_Plate.AS_BearbeitungsType.Zinken
                            ' pUeberlappungGegen is bound to the parameter that receives the
                            ' thickness of the accepting plate.
                            If CreateGegenBearbeitung(pBearbeitungsType, pgegenBearbKoordinaten, pVektorpoint, pGegenbearbeitung, gegenplattenIDs, pModelSpace, _
                            pUeberlappungGegen, pIsPreView, pBearbSeite.IsWithSecondBohrung, pUeberlappung) Then
                                isThereGegenBearbeitung = True

                                ' Fieser Hack für die Vorschau und für die Zapfenbestimmung
                                If pIsPreView Then
                                    ' For preview, a tenon with the counterpart's dimensions is
                                    ' added to the list ahead of the plate's own tenon.
                                    pEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(x, y), New AS_Vector2d(-locOrigY, locOrigX), 90)
                                    gegenplattenThickness = pBearbeitungGegen.Depth

                                    Zapfen = New AS_Zapfen(New AS_Point2d(0, -TheKnotsOffset), New AS_Vector2d(1, 0), pGegenbearbeitung.Length, pGegenbearbeitung.Width, pGegenbearbeitung.Depth, 90, pEbene, _
                                           AS_Zapfen.AS_Korrektur.Middle, True, True, pBearbeitungGegen.Priority)

                                    preViewZapfen.Add(Zapfen)
                                End If
                            End If

                            ' The plate's own tenon uses the opposite normal, so it faces the
                            ' other way from the counterpart plane.
                            pEbene2 = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(x, y), New AS_Vector2d(locOrigY, -locOrigX), 90)
                            pEbene2.SetMitteUnten(True, False)

                            ' This tenon has this plate's dimensions and priority, shifted along Z
                            ' by the side offset.
                            Zapfen = New AS_Zapfen(New AS_Point2d(0, -TheKnotsOffset), New AS_Vector2d(1, 0), ZapfenBreite, Umfangslinie, ZapfenLaenge, 90, pEbene2, _
                                  AS_Zapfen.AS_Korrektur.Middle, True, True, pBearbeitung.Priority)
                            Zapfen.SetOffsetZ(pBearbSeite.OffsetZ)

                            ' Without an accepted counterpart the tenon is discarded. This keeps
                            ' the two sides of the joint in step.
                            If isThereGegenBearbeitung Then
                                If pIsPreView Then
                                    preViewZapfen.Add(Zapfen)
                                Else
                                    ' The bounding box must be set before the tenon joins _Zapfen,
                                    ' and the outline is then rebuilt to include it.
                                    exportKoordinaten = GetLocalKoordinatenZapfen(Zapfen)
                                    Zapfen.SetBoundingbox(exportKoordinaten)
                                    _Zapfen.Add(Zapfen)
                                    UpdateUmfassungslinie()
                                End If
                            End If

                        End If
                    Next
                End If

            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' Offers the counter-machining to the other plates in model-space order. The first touching
    ''' plate that accepts it wins, so at most one plate receives it per call.
    ''' </summary>
    Private Function CreateGegenBearbeitung(ByVal pBearbeitungsType As AS_Plate.AS_BearbeitungsType, _
                        ByVal pBohrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, _
                        ByVal pVektorpoint As AS_Point3d, _
                        ByVal pBearbeitungGegen As AS_Panel.AS_Bearb, _
                        ByRef pGegenplattenIDs As ArrayList, _
                       ByVal pModelSpace As AS_ModelSpace, ByRef pGegenplattenThickness As Double, ByVal pIsPreView As Boolean, ByVal pIsWithSecondBohrung As Boolean, _
                       ByRef pUeberlappung As Double) As Boolean
        Dim hstIDs As Integer = 0
        Dim i As Integer
        Dim pGegenPlate As AS_Plate

        For i = 0 To pModelSpace.PlatesCount - 1
            pGegenPlate = CType(pModelSpace.Plate(i), AS_Plate)
            ' The plate itself is skipped, so it never receives its own counterpart.
            If pGegenPlate IsNot Me Then
                ' The cheap bounding-box contact test runs first, so the detailed acceptance check
                ' happens only for plates that touch within tolerance.
                If BoundingBox.Touches(pGegenPlate.BoundingBox, AS_Static.IdentischToleranz) = True Then
                    If pGegenPlate.RecievesGegenBearbeitung(pBearbeitungsType, pBohrKoordinaten, pVektorpoint, pBearbeitungGegen, pIsPreView, pIsWithSecondBohrung, pUeberlappung) Then

                        ' The ID list collects the involved plates across calls without
                        ' duplicates.
                        If pGegenplattenIDs.Contains(pGegenPlate.ID) = False Then pGegenplattenIDs.Add(pGegenPlate.ID)
                        pGegenplattenThickness = pGegenPlate.Staerke
                        Return True
                    End If
                End If
            End If
        Next

        ' False means no touching plate accepted the machining. The caller then drops the tenon.
        Return False
    End Function

End Class
