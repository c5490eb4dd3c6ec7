' Builds side processings for a plate outline and returns them as preview geometry or face
' identifiers. The selected knots of _Umriss are gathered from four edge lists. They can be
' narrowed to the span between one or two picked points, then handed to the helper for the
' requested processing type. BearbeitungSeite is the single entry point; it reads the object's
' _Umriss outline, its Koordinaten system and _Staerke. Two parallel ArrayLists, one of knot
' indices and one of Boolean bypass flags, carry the selection to the helpers and must stay the
' same length and order. Results go back through the ByRef array pPreViewData.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class AS_Plate
    Inherits AS_Object3D

#Region "Membervariablen"

    ' ------------------- Abmessungen, Position -----------

#End Region

#Region "Externe Bearbeitungs-Funtionen"

    ''' <summary>
    ''' Returns False when no candidate knot is selected or the chosen helper reports failure,
    ''' otherwise True. pBearbeitungsTyp picks the helper: 0 BearbeitungSeiteBohrung, 1
    ''' BearbeitungSeiteTasche, 2 BearbeitungSeiteSaegenut, 3 BearbeitungSeiteFraesung, 4
    ''' BearbeitungKanteFraesung, 5 BearbeitungSeiteZapfen, 6 BearbeitungSeiteZinken; any other
    ''' value calls none and still returns True. pBearbSeite supplies the side selection, the picked
    ''' points and the direction. pImportKoordinaten is the system the picked points arrive in and
    ''' the preview is returned in.
    ''' </summary>
    Public Function BearbeitungSeite(ByVal pSeiteID As Integer, _
                                     ByVal pBearbeitungsTyp As Byte, _
                                     ByVal pIsPreView As Boolean, _
                                     ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, _
                                     ByRef pBearbeitung As AS_Panel.AS_Bearb, _
                                     ByRef pBearbeitungGegen As AS_Panel.AS_Bearb, _
                                     ByRef pBearbeitungOben As AS_Panel.AS_Bearb, _
                                     ByRef pBearbeitungUnten As AS_Panel.AS_Bearb, _
                                     ByRef pPreViewData() As AS_Panel.AS_ExportBisetVertex3d, _
                                     ByVal pModelSpace As AS_ModelSpace, _
                                     ByRef pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem) As Boolean
        ' in der Erweiterung ist boolean, da bei der Anaylse festgestellt ermittelt wird, ob die Bearbeitung erfolgreich war

        Dim tmpReturn As Boolean = False
        ' These four flags choose which of the four edge lists from GetStirnseiten feed the
        ' candidate list; tmpReturn gates list 3 and is not the function's result.
        Dim tmpTestNull As Boolean = False
        Dim tmpTestLaenge As Boolean = False
        Dim tmpTestBreite As Boolean = False
        ' Filled by the helper called below and read back with CInt; in non-preview mode each
        ' entry ends up in the Kenn field of pPreViewData.
        Dim tmpAufMachFlaechen As New ArrayList

        ' Candidate knot indices of _Umriss in collection order; tmpIsBypasOn holds the matching
        ' bypass flag at the same position, and every Add in this method appends to both lists
        ' together.
        Dim tmpIndexListe As New ArrayList
        Dim tmpIsBypasOn As New ArrayList
        Dim tmpSeitenListe As ArrayList = Nothing
        Dim tmpIsZielSeite As Boolean = False
        Dim tmpBypasOn As Boolean = False
        Dim tmpRundum As Boolean = False
        Dim tmpAnklicken As Boolean = False
        Dim tmpIsKante As Boolean = False
        Dim tmpMitRundungen As Boolean = True

        ' Edge milling (type 4) reads the edge lists without roundings and treats WhichSeitenType
        ' 0 as a walk around the whole contour. It is the only type for which click mode
        ' (IsInAnklickModus) is honoured.
        If pBearbeitungsTyp = 4 Then
            tmpIsKante = True
            tmpMitRundungen = False
            Select Case pBearbSeite.WhichSeitenType
                Case 0
                    tmpRundum = True
            End Select
            If pBearbeitung.IsInAnklickModus = True Then
                tmpAnklicken = True
            End If
        End If

        Dim tmpStirnseite0 As ArrayList = Nothing
        Dim tmpStirnseite1 As ArrayList = Nothing
        Dim tmpStirnseite2 As ArrayList = Nothing
        Dim tmpStirnseite3 As ArrayList = Nothing

        ' The four lists are filled ByRef; their elements are later converted with CInt and used
        ' as knot indices of _Umriss.
        _Umriss.GetStirnseiten(tmpMitRundungen, tmpStirnseite0, tmpStirnseite1, tmpStirnseite2, tmpStirnseite3)


        ' Single processing and click mode consider all four lists; the narrowing step further
        ' down then reduces them to the picked span.
        If pBearbSeite.IsEinzelBearbeitung = True Or tmpAnklicken = True Then
            tmpTestNull = True
            tmpTestLaenge = True
            tmpTestBreite = True
            tmpReturn = True
        Else

            ' Example: WhichSeitenType 6 sets tmpTestNull and tmpTestLaenge, so list 0 and then
            ' list 1 are collected below. A value outside 0 to 7 sets no flag, and the method
            ' returns False at the empty-list check.
            Select Case pBearbSeite.WhichSeitenType
                Case 0 '  Alle
                    tmpTestNull = True
                    tmpTestLaenge = True
                    tmpTestBreite = True
                    tmpReturn = True
                Case 1 ' nur Bearbeitungsseite
                    tmpTestNull = True
                    tmpTestLaenge = True
                    tmpTestBreite = True
                    tmpReturn = True
                Case 2 ' Bearbeitungsseite gegen
                    tmpTestLaenge = True
                Case 3 ' Bearbeitungsseite oben
                    tmpTestNull = True
                Case 4 ' Bearbeitungsseite unten
                    tmpTestBreite = True
                Case 5 ' nur gegen
                    tmpReturn = True
                Case 6 ' oben und gegen
                    tmpTestNull = True
                    tmpTestLaenge = True
                Case 7 ' unten und gegen
                    tmpTestBreite = True
                    tmpReturn = True
            End Select
        End If


        ' Collection order is list 0, list 3, list 1, list 2, not numeric order. The nearest-knot
        ' search keeps the first of equally distant knots, so this order decides ties. Lists 1 and
        ' 2 are tagged with bypass True, lists 0 and 3 with False.
        For i As Integer = 0 To 3

            Select Case i
                Case 0
                    tmpSeitenListe = tmpStirnseite0
                    tmpIsZielSeite = tmpTestNull
                    tmpBypasOn = False
                Case 1
                    tmpSeitenListe = tmpStirnseite3
                    tmpIsZielSeite = tmpReturn
                    tmpBypasOn = False
                Case 2
                    tmpSeitenListe = tmpStirnseite1
                    tmpIsZielSeite = tmpTestLaenge
                    tmpBypasOn = True
                Case 3
                    tmpSeitenListe = tmpStirnseite2
                    tmpIsZielSeite = tmpTestBreite
                    tmpBypasOn = True
            End Select

            ' A knot present in two selected lists is added twice, each time with its own list's
            ' flag; the walks below always take the flag of the first match.
            If tmpIsZielSeite = True Then
                For Each tmpObjekt As Object In tmpSeitenListe
                    Dim tmpID As Integer = CInt(tmpObjekt)
                    tmpIndexListe.Add(tmpID)
                    tmpIsBypasOn.Add(tmpBypasOn)
                Next
            End If

        Next

        ' Nothing selected: fail before any coordinate work or helper call, leaving pPreViewData
        ' untouched.
        If tmpIndexListe.Count = 0 Then
            Return False
        End If

        Dim tmpStartIndex As Integer = 0
        Dim tmpStartIndex0 As Integer = 0
        Dim tmpEndIndex As Integer = 0
        Dim tmpKoordinateX As Double = 0
        Dim tmpKoordinateY As Double = 0

        Dim tmpKoordinateX2 As Double = 0
        Dim tmpKoordinateY2 As Double = 0

        ' Set when a second point (X2, Y2) distinct from the first is given; it enables the
        ' end-knot search and the span walk between two different knots.
        Dim tmpTestKleiner2 As Boolean = False

        ' roter Pfeil berechnen
        If pBearbSeite.IsEinzelBearbeitung = True OrElse pBearbSeite.WhichSeitenType = 1 OrElse tmpRundum = True OrElse tmpAnklicken = True Then
            ' Narrowing step, run for single processing, WhichSeitenType 1, full-contour edge
            ' milling or click mode. It maps the picked point or points into the plate's own X/Y
            ' system and matches each to the nearest candidate knot. It then replaces the
            ' candidate lists with the knots walked from start to end.
            Dim tmpNeueIndexListe As New ArrayList
            Dim tmpNeueBypasListe As New ArrayList
            ' Plate coordinate system: its origin and Z axis are handed to KreuzungsPunktEbene,
            ' and its origin and X/Y axes express the resulting 3D point in plate coordinates.
            Dim tmpOriginNeuKs As AS_Panel.AS_ExportKoordinatenSystem = Koordinaten.GetKoordinaten
            Dim tmpVektorXNeu As New AS_Vector3d _
                                       (pImportKoordinaten.VektorZ_X, _
                                        pImportKoordinaten.VektorZ_Y, _
                                        pImportKoordinaten.VektorZ_Z)
            Dim tmpVektorYNeu As New AS_Vector3d _
                                       (tmpOriginNeuKs.VektorZ_X, _
                                        tmpOriginNeuKs.VektorZ_Y, _
                                        tmpOriginNeuKs.VektorZ_Z)
            Dim tmpBasispunktYNeu As New AS_Point3d _
                                    (tmpOriginNeuKs.Origin_X, _
                                     tmpOriginNeuKs.Origin_Y, _
                                     tmpOriginNeuKs.Origin_Z)
            Dim tmpX As Double = pBearbSeite.X
            Dim tmpY As Double = pBearbSeite.Y
            Dim tmpVektorNeu As New AS_Point3d(0, 0, 0)
            ' (X, Y) is given in the import system; origin + X*VektorX + Y*VektorY turns it into a
            ' 3D point. Example: origin (100,0,0), X axis (1,0,0), Y axis (0,0,1), X=20, Y=5 gives
            ' (120,0,5). This point and the import Z axis are passed with the plate origin and
            ' plate Z axis.
            Dim tmpBasispunktNeu As New AS_Point3d(pImportKoordinaten.Origin_X + (tmpX * pImportKoordinaten.VektorX_X) + (tmpY * pImportKoordinaten.VektorY_X), _
                                                   pImportKoordinaten.Origin_Y + (tmpX * pImportKoordinaten.VektorX_Y) + (tmpY * pImportKoordinaten.VektorY_Y), _
                                                   pImportKoordinaten.Origin_Z + (tmpX * pImportKoordinaten.VektorX_Z) + (tmpY * pImportKoordinaten.VektorY_Z))
            If Mathe.KreuzungsPunktEbene(tmpBasispunktNeu, tmpVektorXNeu, _
                                         tmpBasispunktYNeu, tmpVektorYNeu, _
                                         tmpVektorNeu) = True Then
                ' The 3D result is projected onto the plate axes by dot products relative to the
                ' plate origin; with an identity plate system the point (30,40,18) becomes X=30,
                ' Y=40.
                tmpKoordinateX = (tmpVektorNeu.X - tmpOriginNeuKs.Origin_X) * tmpOriginNeuKs.VektorX_X + _
                                 (tmpVektorNeu.Y - tmpOriginNeuKs.Origin_Y) * tmpOriginNeuKs.VektorX_Y + _
                                 (tmpVektorNeu.Z - tmpOriginNeuKs.Origin_Z) * tmpOriginNeuKs.VektorX_Z
                tmpKoordinateY = (tmpVektorNeu.X - tmpOriginNeuKs.Origin_X) * tmpOriginNeuKs.VektorY_X + _
                                 (tmpVektorNeu.Y - tmpOriginNeuKs.Origin_Y) * tmpOriginNeuKs.VektorY_Y + _
                                 (tmpVektorNeu.Z - tmpOriginNeuKs.Origin_Z) * tmpOriginNeuKs.VektorY_Z
            Else
                ' When KreuzungsPunktEbene returns False, the raw import coordinates are used
                ' unchanged as plate coordinates.
                tmpKoordinateX = tmpX
                tmpKoordinateY = tmpY
            End If


            ' In click-single mode the distance test is skipped and the second point is converted
            ' regardless. Otherwise a second point counts only if it lies farther than
            ' IdentischToleranz from the first.
            If pBearbeitung.IsInAnklickEinzelModus = True Then

            ElseIf Mathe.Distance(pBearbSeite.X, pBearbSeite.Y, pBearbSeite.X2, pBearbSeite.Y2) > AS_Static.IdentischToleranz Then
                tmpTestKleiner2 = True
            End If

            ' The second point goes through the same mapping as the first; when none of the three
            ' conditions holds, tmpKoordinateX2 and tmpKoordinateY2 stay 0 and are still passed to
            ' the helpers.
            If pBearbeitung.IsInAnklickEinzelModus = True OrElse tmpTestKleiner2 = True OrElse tmpAnklicken = True Then

                tmpX = pBearbSeite.X2
                tmpY = pBearbSeite.Y2
                tmpVektorNeu = New AS_Point3d(0, 0, 0)
                tmpBasispunktNeu = New AS_Point3d(pImportKoordinaten.Origin_X + (tmpX * pImportKoordinaten.VektorX_X) + (tmpY * pImportKoordinaten.VektorY_X), _
                                                  pImportKoordinaten.Origin_Y + (tmpX * pImportKoordinaten.VektorX_Y) + (tmpY * pImportKoordinaten.VektorY_Y), _
                                                  pImportKoordinaten.Origin_Z + (tmpX * pImportKoordinaten.VektorX_Z) + (tmpY * pImportKoordinaten.VektorY_Z))
                If Mathe.KreuzungsPunktEbene(tmpBasispunktNeu, tmpVektorXNeu, _
                                             tmpBasispunktYNeu, tmpVektorYNeu, _
                                             tmpVektorNeu) = True Then
                    tmpKoordinateX2 = (tmpVektorNeu.X - tmpOriginNeuKs.Origin_X) * tmpOriginNeuKs.VektorX_X + _
                                      (tmpVektorNeu.Y - tmpOriginNeuKs.Origin_Y) * tmpOriginNeuKs.VektorX_Y + _
                                      (tmpVektorNeu.Z - tmpOriginNeuKs.Origin_Z) * tmpOriginNeuKs.VektorX_Z
                    tmpKoordinateY2 = (tmpVektorNeu.X - tmpOriginNeuKs.Origin_X) * tmpOriginNeuKs.VektorY_X + _
                                      (tmpVektorNeu.Y - tmpOriginNeuKs.Origin_Y) * tmpOriginNeuKs.VektorY_Y + _
                                      (tmpVektorNeu.Z - tmpOriginNeuKs.Origin_Z) * tmpOriginNeuKs.VektorY_Z
                Else
                    tmpKoordinateX2 = tmpX
                    tmpKoordinateY2 = tmpY
                End If

            End If

            ' Click-single mode skips the nearest-knot search: the new list holds only
            ' tmpStartIndex0, which still has its initial value 0 here, with bypass False.
            If pBearbeitung.IsInAnklickEinzelModus = True Then
                tmpNeueIndexListe.Add(tmpStartIndex0)
                tmpBypasOn = False
                tmpNeueBypasListe.Add(tmpBypasOn)

            Else

                Dim tmpTestPunkt0 As Double = 0
                Dim tmpMinDistance As Double = 0

                ' Nearest start knot: straight knots use DistancePointToLine with the knot's
                ' start, direction and length, and rounded knots use the minimum distance to the
                ' polyline from GetRundung. The first candidate seeds the minimum, and a later one
                ' wins only if strictly closer.
                For i As Integer = 0 To tmpIndexListe.Count - 1

                    tmpStartIndex = CInt(tmpIndexListe(i))
                    Dim tmpKnot As AS_BisetKnot = CType(_Umriss.Knot(tmpStartIndex), AS_BisetKnot)

                    If tmpKnot Is Nothing = False Then
                        If tmpKnot.IsGeradeLinie = True Then
                            tmpTestPunkt0 = Mathe.DistancePointToLine(tmpKnot.X, tmpKnot.Y, tmpKnot.nvX, tmpKnot.nvY, tmpKnot.Laenge, tmpKoordinateX, tmpKoordinateY)
                        Else
                            Dim tmpVerlaengerung0 As AS_Polyline = Nothing
                            ' If GetRundung returns False, tmpTestPunkt0 keeps the previous
                            ' candidate's distance, and this knot is compared using that value.
                            If _Umriss.GetRundung(tmpStartIndex, tmpVerlaengerung0) Then
                                tmpTestPunkt0 = tmpVerlaengerung0.GetMinDistance(New AS_Point2d(tmpKoordinateX, tmpKoordinateY))
                            End If
                        End If

                        If i = 0 Then
                            tmpMinDistance = tmpTestPunkt0
                            tmpStartIndex0 = tmpStartIndex
                        ElseIf tmpTestPunkt0 < tmpMinDistance Then
                            tmpMinDistance = tmpTestPunkt0
                            tmpStartIndex0 = tmpStartIndex
                        End If
                    End If
                Next

                ' Without a second point the span is a single knot, so the end defaults to the
                ' start.
                tmpEndIndex = tmpStartIndex0

                ' The same search, run for the second point, sets tmpEndIndex and leaves the start
                ' knot found above as it is.
                If tmpTestKleiner2 = True OrElse tmpAnklicken = True Then

                    tmpTestPunkt0 = 0
                    tmpMinDistance = 0

                    For i As Integer = 0 To tmpIndexListe.Count - 1

                        tmpStartIndex = CInt(tmpIndexListe(i))
                        Dim tmpKnot As AS_BisetKnot = CType(_Umriss.Knot(tmpStartIndex), AS_BisetKnot)

                        If tmpKnot Is Nothing = False Then
                            If tmpKnot.IsGeradeLinie = True Then
                                tmpTestPunkt0 = Mathe.DistancePointToLine(tmpKnot.X, tmpKnot.Y, tmpKnot.nvX, tmpKnot.nvY, tmpKnot.Laenge, tmpKoordinateX2, tmpKoordinateY2)
                            Else
                                Dim tmpVerlaengerung0 As AS_Polyline = Nothing
                                If _Umriss.GetRundung(tmpStartIndex, tmpVerlaengerung0) Then
                                    tmpTestPunkt0 = tmpVerlaengerung0.GetMinDistance(New AS_Point2d(tmpKoordinateX2, tmpKoordinateY2))
                                End If
                            End If

                            If i = 0 Then
                                tmpMinDistance = tmpTestPunkt0
                                tmpEndIndex = tmpStartIndex
                            ElseIf tmpTestPunkt0 < tmpMinDistance Then
                                tmpMinDistance = tmpTestPunkt0
                                tmpEndIndex = tmpStartIndex
                            End If
                        End If
                    Next

                End If

                ' Click mode decides between a partial span and the whole contour, so tmpRundum is
                ' recomputed from scratch here.
                If tmpAnklicken = True Then
                    tmpRundum = False
                    ' The direction is checked only when both points hit the same rounded knot; on
                    ' a straight knot or on two different knots tmpRundum stays False.
                    If tmpStartIndex0 = tmpEndIndex Then

                        Dim tmpPoly As AS_Polyline = Nothing
                        If _Umriss.GetRundung(tmpStartIndex0, tmpPoly) Then
                            Dim tmpLenghAfang As Double = 0
                            Dim tmpLenghEnde As Double = 0
                            Dim tmpDistance0 As Double = tmpPoly.GetMinDistance(New AS_Point2d(tmpKoordinateX, tmpKoordinateY))
                            Dim tmpDistance2 As Double = tmpPoly.GetMinDistance(New AS_Point2d(tmpKoordinateX2, tmpKoordinateY2))

                            Dim tmpFinalIndex2 As Integer
                            Dim tmpFinalFaktor2 As Double

                            Dim tmpFinalIndex As Integer
                            Dim tmpFinalFaktor As Double
                            ' Both points are located on the polyline as lengths from its start,
                            ' each searched within its own minimum distance plus 1.5 times
                            ' MatheToleranz. The Boolean results are not acted on; the lengths are
                            ' compared afterwards either way.
                            If tmpPoly.GetLengthByKoordinaten(tmpKoordinateX, tmpKoordinateY, (tmpDistance0 + (AS_Static.MatheToleranz * 1.5)), _
                                                      tmpLenghAfang, tmpFinalIndex, tmpFinalFaktor) = True AndAlso _
                               tmpPoly.GetLengthByKoordinaten(tmpKoordinateX2, tmpKoordinateY2, (tmpDistance2 + (AS_Static.MatheToleranz * 1.5)), _
                                                      tmpLenghEnde, tmpFinalIndex2, tmpFinalFaktor2) = True Then
                            End If


                            ' Equal lengths within IdentischToleranz mean both clicks are at the
                            ' same spot, taken as the whole contour. Otherwise a start before the
                            ' end with IsClockwise, or a start after the end without it, also
                            ' gives the whole contour; the other two combinations keep the single
                            ' knot. Example: lengths 10 and 40 with IsClockwise True select the
                            ' whole contour.
                            If Abs(tmpLenghAfang - tmpLenghEnde) < AS_Static.IdentischToleranz Then
                                tmpRundum = True

                            ElseIf tmpLenghAfang < tmpLenghEnde Then
                                If pBearbSeite.IsClockwise = True Then
                                    tmpRundum = True
                                Else

                                End If
                            Else
                                If pBearbSeite.IsClockwise = True Then

                                Else
                                    tmpRundum = True
                                End If
                            End If
                        End If
                    End If
                End If

                ' Whole-contour walk: the end is forced to the start knot so the walk stops only
                ' on returning to it; the start is added first with its flag.
                If tmpRundum = True Then
                    tmpEndIndex = tmpStartIndex0
                    Dim tmpIndex As Integer = CInt(tmpStartIndex0)
                    Dim tmpLastIndex As Integer = CInt(tmpStartIndex0)
                    For i As Integer = 0 To tmpIndexListe.Count - 1
                        If tmpIndex = tmpIndexListe(i) Then
                            tmpBypasOn = CBool(tmpIsBypasOn(i))
                            tmpNeueIndexListe.Add(tmpIndex)
                            tmpNeueBypasListe.Add(tmpBypasOn)
                            Exit For
                        End If
                    Next

                    ' The walk is bounded to _Umriss.Count + 1 steps in case the end knot is never
                    ' reached. Clockwise edge milling steps with PrevKnot, every other case with
                    ' NextKnot.
                    For i As Integer = 0 To _Umriss.Count

                        If pBearbeitungsTyp = 4 AndAlso pBearbSeite.IsClockwise = True Then
                            tmpLastIndex = _Umriss.PrevKnot(tmpIndex)
                        Else
                            tmpLastIndex = _Umriss.NextKnot(tmpIndex)
                        End If

                        ' A neighbour lookup that returns the same index leaves nowhere to go, so
                        ' the walk ends there.
                        If tmpLastIndex = tmpIndex Then
                            Exit For
                        Else
                            tmpIndex = tmpLastIndex
                        End If

                        ' With IsAtEcke the walk stops on reaching the start again without
                        ' re-adding it; without it the start knot is appended a second time,
                        ' closing the loop. Example: candidates 2, 3, 4, start 2, and NextKnot
                        ' visiting 3, 4 then non-candidates back to 2 give 2, 3, 4 with IsAtEcke
                        ' and 2, 3, 4, 2 without.
                        If pBearbeitung.IsAtEcke = True AndAlso tmpIndex = tmpEndIndex Then
                            Exit For

                        End If

                        ' Knots that are not candidates are walked through but not added, so a
                        ' span can cross unselected edges.
                        For k As Integer = 0 To tmpIndexListe.Count - 1
                            If tmpIndex = tmpIndexListe(k) Then
                                tmpBypasOn = CBool(tmpIsBypasOn(k))
                                tmpNeueIndexListe.Add(tmpIndex)
                                tmpNeueBypasListe.Add(tmpBypasOn)
                                Exit For
                            End If
                        Next

                        If tmpIndex = tmpEndIndex Then
                            Exit For
                        End If
                    Next
                ElseIf tmpStartIndex0 = tmpEndIndex Then
                    ' Both points matched the same knot and no full contour was chosen: the list
                    ' shrinks to that one knot with its flag.
                    tmpTestKleiner2 = False
                    For i As Integer = 0 To tmpIndexListe.Count - 1
                        If tmpStartIndex0 = tmpIndexListe(i) Then
                            tmpBypasOn = CBool(tmpIsBypasOn(i))
                            tmpNeueIndexListe.Add(tmpStartIndex0)
                            tmpNeueBypasListe.Add(tmpBypasOn)
                            Exit For
                        End If
                    Next
                Else
                    ' Partial span from the start knot to the end knot in walk direction, both
                    ' included. Example: candidates 1, 2, 3, 4, start 4, end 1, and NextKnot
                    ' stepping 4, 5, 0, 1 give 4 then 1, since 5 and 0 are not candidates.
                    Dim tmpIndex As Integer = CInt(tmpStartIndex0)
                    Dim tmpLastIndex As Integer = CInt(tmpStartIndex0)
                    For i As Integer = 0 To tmpIndexListe.Count - 1
                        If tmpIndex = tmpIndexListe(i) Then
                            tmpBypasOn = CBool(tmpIsBypasOn(i))
                            tmpNeueIndexListe.Add(tmpIndex)
                            tmpNeueBypasListe.Add(tmpBypasOn)
                            Exit For
                        End If
                    Next

                    For i As Integer = 0 To _Umriss.Count
                        If pBearbeitungsTyp = 4 AndAlso pBearbSeite.IsClockwise = True Then
                            tmpLastIndex = _Umriss.PrevKnot(tmpIndex)
                        Else
                            tmpLastIndex = _Umriss.NextKnot(tmpIndex)
                        End If

                        If tmpLastIndex = tmpIndex Then
                            Exit For
                        Else
                            tmpIndex = tmpLastIndex
                        End If

                        For k As Integer = 0 To tmpIndexListe.Count - 1
                            If tmpIndex = tmpIndexListe(k) Then
                                tmpBypasOn = CBool(tmpIsBypasOn(k))
                                tmpNeueIndexListe.Add(tmpIndex)
                                tmpNeueBypasListe.Add(tmpBypasOn)
                                Exit For
                            End If

                        Next

                        ' Unlike the full-contour walk there is no IsAtEcke check here; the end
                        ' knot is added before stopping.
                        If tmpIndex = tmpEndIndex Then
                            Exit For
                        End If

                    Next
                End If

            End If

            ' The narrowed lists, in walk order, replace the candidates for the helper call.
            tmpIndexListe = tmpNeueIndexListe
            tmpIsBypasOn = tmpNeueBypasListe

        End If


        ' The helpers fill these result lists. Types 3 and 4 share pFraeslListe and types 5 and 6
        ' share pZapfenListe, and the preview branch relies on that pairing.
        Dim pBohrungsListe As New ArrayList
        Dim pSaegeSchnittListe As New ArrayList
        Dim pFraeslListe As New ArrayList
        Dim pTascheListe As New ArrayList
        Dim pZapfenListe As New ArrayList

        ' Each helper gets the same selection, both picked points in plate coordinates, the
        ' processing records and tmpAufMachFlaechen, and fills its own result list. A False from
        ' any helper aborts with False and leaves pPreViewData untouched.
        Select Case pBearbeitungsTyp
            Case 0
                If Not BearbeitungSeiteBohrung(tmpIndexListe, tmpIsBypasOn, tmpKoordinateX, tmpKoordinateY, _
                                           tmpKoordinateX2, tmpKoordinateY2, _
                                           pBearbeitung, _
                                           pBearbeitungGegen, _
                                           pBearbeitungOben, _
                                           pBearbeitungUnten, _
                                           pModelSpace, _
                                           pBearbSeite, _
                                           tmpAufMachFlaechen, _
                                           pIsPreView, _
                                           pBohrungsListe) Then
                    Return False
                End If
            Case 1
                If Not BearbeitungSeiteTasche(tmpIndexListe, tmpIsBypasOn, tmpKoordinateX, tmpKoordinateY, _
                                           tmpKoordinateX2, tmpKoordinateY2, _
                                           pBearbeitung, _
                                           pBearbeitungGegen, _
                                           pBearbeitungOben, _
                                           pBearbeitungUnten, _
                                           pModelSpace, _
                                           pBearbSeite, _
                                           tmpAufMachFlaechen, _
                                           pIsPreView, _
                                           pTascheListe) Then
                    Return False
                End If
            Case 2
                If Not BearbeitungSeiteSaegenut(tmpIndexListe, tmpIsBypasOn, tmpKoordinateX, tmpKoordinateY, _
                                           tmpKoordinateX2, tmpKoordinateY2, _
                                           pBearbeitung, _
                                           pBearbeitungGegen, _
                                           pBearbeitungOben, _
                                           pBearbeitungUnten, _
                                           pModelSpace, _
                                           pBearbSeite, _
                                           tmpAufMachFlaechen, _
                                           pIsPreView, _
                                           pSaegeSchnittListe) Then
                    Return False
                End If
            Case 3
                If Not BearbeitungSeiteFraesung(tmpIndexListe, tmpIsBypasOn, tmpKoordinateX, tmpKoordinateY, _
                                           tmpKoordinateX2, tmpKoordinateY2, _
                                           pBearbeitung, _
                                           pBearbeitungGegen, _
                                           pBearbeitungOben, _
                                           pBearbeitungUnten, _
                                           pModelSpace, _
                                           pBearbSeite, _
                                           tmpAufMachFlaechen, _
                                           pIsPreView, _
                                           pFraeslListe) Then
                    Return False
                End If
            Case 4
                If Not BearbeitungKanteFraesung(tmpIndexListe, tmpIsBypasOn, tmpKoordinateX, tmpKoordinateY, _
                                           tmpKoordinateX2, tmpKoordinateY2, _
                                           pBearbeitung, _
                                           pBearbeitungGegen, _
                                           pBearbeitungOben, _
                                           pBearbeitungUnten, _
                                           pModelSpace, _
                                           pBearbSeite, _
                                           tmpAufMachFlaechen, _
                                           pIsPreView, _
                                           pFraeslListe) Then
                    Return False
                End If

            Case 5  ' Zapfen
                ' Two-pass build: the first call (last argument True) fills pZapfenListe and
                ' tmplist, and Zapfenecken receives both. pZapfenListe is then cleared and rebuilt
                ' by the second call (False) with the same tmplist. Zapfenecken's return value is
                ' not used.
                Dim tmplist As New ArrayList
                If BearbeitungSeiteZapfen(tmpIndexListe, tmpIsBypasOn, tmpKoordinateX, tmpKoordinateY, _
                                           tmpKoordinateX2, tmpKoordinateY2, _
                                           pBearbeitung, _
                                           pBearbeitungGegen, _
                                           pBearbeitungOben, _
                                           pBearbeitungUnten, _
                                           pModelSpace, _
                                           pBearbSeite, _
                                           tmpAufMachFlaechen, _
                                           pIsPreView, _
                                           pZapfenListe, _
                                           tmplist, _
                                           True) Then
                    If Zapfenecken(pZapfenListe, tmplist) = True Then
                    End If

                    ' Only pZapfenListe is reset; tmplist keeps what the first pass and
                    ' Zapfenecken left in it for the second pass.
                    pZapfenListe.Clear()
                    If Not BearbeitungSeiteZapfen(tmpIndexListe, tmpIsBypasOn, tmpKoordinateX, tmpKoordinateY, _
                                           tmpKoordinateX2, tmpKoordinateY2, _
                                           pBearbeitung, _
                                           pBearbeitungGegen, _
                                           pBearbeitungOben, _
                                           pBearbeitungUnten, _
                                           pModelSpace, _
                                           pBearbSeite, _
                                           tmpAufMachFlaechen, _
                                           pIsPreView, _
                                           pZapfenListe, _
                                           tmplist, _
                                           False) Then
                        Return False
                    End If
                Else
                    Return False
                End If


            ' BearbeitungSeiteZinken also writes into pZapfenListe, so the preview treats types 5
            ' and 6 alike.
            Case 6  ' Zinken
                If Not BearbeitungSeiteZinken(tmpIndexListe, tmpIsBypasOn, tmpKoordinateX, tmpKoordinateY, _
                                          tmpKoordinateX2, tmpKoordinateY2, _
                                          pBearbeitung, _
                                          pBearbeitungGegen, _
                                          pBearbeitungOben, _
                                          pBearbeitungUnten, _
                                          pModelSpace, _
                                          pBearbSeite, _
                                          tmpAufMachFlaechen, _
                                          pIsPreView, _
                                          pZapfenListe) Then
                    Return False
                End If

        End Select


        ' Preview: size pPreViewData from the result objects, let each object write its faces into
        ' it, then convert the filled entries into 2D coordinates of the import system.
        If pIsPreView = True Then

            tmpKoordinateX = 0
            tmpKoordinateY = 0

            Dim tmpAnzahlPfeilArray As Integer = 0

            ' Passed to every GetFaces call; the conversion loop below uses it as the index of the
            ' last filled entry, so while it stays -1 nothing is converted.
            Dim tmpTyp As Integer = -1

            Select Case pBearbeitungsTyp
                Case 0
                    Dim tmpBohrung As AS_Bohrung = Nothing
                    For i As Integer = 0 To pBohrungsListe.Count - 1
                        tmpBohrung = CType(pBohrungsListe(i), AS_Bohrung)
                        ' Each drilling reserves FacesCount + 1 + 3 entries, and ReDim with n
                        ' yields n + 1 elements. Example: two drillings with 8 faces each give 24,
                        ' so indices 0 to 24.
                        tmpAnzahlPfeilArray += (tmpBohrung.FacesCount + 1 + 3)
                    Next

                    ReDim pPreViewData(tmpAnzahlPfeilArray)

                    For i As Integer = 0 To pBohrungsListe.Count - 1
                        tmpBohrung = CType(pBohrungsListe(i), AS_Bohrung)
                        Dim tmpKoordinatenSystem As AS_Panel.AS_ExportKoordinatenSystem = GetKoordinatenBohrung(tmpBohrung)
                        tmpBohrung.GetFaces(tmpTyp, 60, i, tmpKoordinatenSystem, _Staerke, pPreViewData, True)
                    Next

                Case 1
                    Dim tmpRechteckTasche As AS_RechteckTasche = Nothing
                    For i As Integer = 0 To pTascheListe.Count - 1
                        tmpRechteckTasche = CType(pTascheListe(i), AS_RechteckTasche)
                        ' Five entries are reserved per pocket, independent of the object's own
                        ' data.
                        tmpAnzahlPfeilArray += 5
                    Next

                    ReDim pPreViewData(tmpAnzahlPfeilArray)

                    For i As Integer = 0 To pTascheListe.Count - 1
                        tmpRechteckTasche = CType(pTascheListe(i), AS_RechteckTasche)
                        Dim tmpKoordinatenSystem As AS_Panel.AS_ExportKoordinatenSystem = GetKoordinatenRechteckTasche(tmpRechteckTasche)
                        tmpRechteckTasche.GetFaces(tmpTyp, 60, i, tmpKoordinatenSystem, _Staerke, pPreViewData, True)
                    Next

                Case 2
                    Dim tmpSaegeSchnitt As AS_SaegeSchnitt = Nothing
                    For i As Integer = 0 To pSaegeSchnittListe.Count - 1
                        tmpSaegeSchnitt = CType(pSaegeSchnittListe(i), AS_SaegeSchnitt)
                        tmpAnzahlPfeilArray += 5
                    Next

                    ReDim pPreViewData(tmpAnzahlPfeilArray)

                    For i As Integer = 0 To pSaegeSchnittListe.Count - 1
                        tmpSaegeSchnitt = CType(pSaegeSchnittListe(i), AS_SaegeSchnitt)
                        Dim tmpKoordinatenSystem As AS_Panel.AS_ExportKoordinatenSystem = GetKoordinatenSaegeschnitt(tmpSaegeSchnitt)
                        tmpSaegeSchnitt.GetFaces(tmpTyp, 60, i, tmpKoordinatenSystem, _Staerke, pPreViewData, True)
                    Next

                Case 3, 4
                    Dim tmpFraeslineaar As AS_FraesLinie = Nothing
                    For i As Integer = 0 To pFraeslListe.Count - 1
                        tmpFraeslineaar = CType(pFraeslListe(i), AS_FraesLinie)
                        ' Milling lines reserve GetFaceDataCount + 1 + 8 entries each; their
                        ' GetFaces call below takes pPreViewData before _Staerke, the reverse of
                        ' the other object types.
                        tmpAnzahlPfeilArray = CInt(tmpAnzahlPfeilArray + (tmpFraeslineaar.GetFaceDataCount + 1 + 8))
                    Next

                    ReDim pPreViewData(tmpAnzahlPfeilArray)

                    For i As Integer = 0 To pFraeslListe.Count - 1
                        tmpFraeslineaar = CType(pFraeslListe(i), AS_FraesLinie)
                        Dim tmpKoordinatenSystem As AS_Panel.AS_ExportKoordinatenSystem = GetKoordinatenFraesung(tmpFraeslineaar)
                        tmpFraeslineaar.GetFaces(tmpTyp, 60, i, tmpKoordinatenSystem, pPreViewData, _Staerke, True)
                    Next

                Case 5, 6
                    Dim tmpZapfen As AS_Zapfen = Nothing
                    Dim tmpRechteckTasche As AS_RechteckTasche = Nothing
                    For i As Integer = 0 To pZapfenListe.Count - 1
                        ' Five entries per element, whether it is an AS_Zapfen or an
                        ' AS_RechteckTasche.
                        tmpAnzahlPfeilArray += 5
                    Next

                    ReDim pPreViewData(tmpAnzahlPfeilArray)

                    For i As Integer = 0 To pZapfenListe.Count - 1
                        ' The list can mix element types; anything that is not an AS_Zapfen is
                        ' cast to AS_RechteckTasche, so the list may only hold those two types.
                        If TypeOf pZapfenListe(i) Is AS_Zapfen Then
                            tmpZapfen = CType(pZapfenListe(i), AS_Zapfen)
                            Dim tmpKoordinatenSystem As AS_Panel.AS_ExportKoordinatenSystem = GetKoordinatenZapfen(tmpZapfen)
                            tmpZapfen.GetFaces(tmpTyp, 80, i, tmpKoordinatenSystem, _Staerke, pPreViewData, True)
                        Else
                            tmpRechteckTasche = CType(pZapfenListe(i), AS_RechteckTasche)
                            Dim tmpKoordinatenSystem As AS_Panel.AS_ExportKoordinatenSystem = GetKoordinatenRechteckTasche(tmpRechteckTasche)
                            tmpRechteckTasche.GetFaces(tmpTyp, 60, i, tmpKoordinatenSystem, _Staerke, pPreViewData, True)
                        End If
                    Next

            End Select

            ' For each filled entry, the point (X, Y, Z) and the Unten point are projected onto
            ' the import X and Y axes relative to the import origin and stored as Single. The Z
            ' fields are left as they are. Example: origin (10,0,0), X axis (1,0,0), Y axis
            ' (0,1,0), point (15,3,2) gives X=5, Y=3.
            For i As Integer = 0 To tmpTyp
                tmpKoordinateX = (pPreViewData(i).X - pImportKoordinaten.Origin_X) * pImportKoordinaten.VektorX_X + (pPreViewData(i).Y - pImportKoordinaten.Origin_Y) * pImportKoordinaten.VektorX_Y + (pPreViewData(i).Z - pImportKoordinaten.Origin_Z) * pImportKoordinaten.VektorX_Z
                tmpKoordinateY = (pPreViewData(i).X - pImportKoordinaten.Origin_X) * pImportKoordinaten.VektorY_X + (pPreViewData(i).Y - pImportKoordinaten.Origin_Y) * pImportKoordinaten.VektorY_Y + (pPreViewData(i).Z - pImportKoordinaten.Origin_Z) * pImportKoordinaten.VektorY_Z
                pPreViewData(i).X = CSng(tmpKoordinateX)
                pPreViewData(i).Y = CSng(tmpKoordinateY)
                tmpKoordinateX = (pPreViewData(i).UntenX - pImportKoordinaten.Origin_X) * pImportKoordinaten.VektorX_X + (pPreViewData(i).UntenY - pImportKoordinaten.Origin_Y) * pImportKoordinaten.VektorX_Y + (pPreViewData(i).UntenZ - pImportKoordinaten.Origin_Z) * pImportKoordinaten.VektorX_Z
                tmpKoordinateY = (pPreViewData(i).UntenX - pImportKoordinaten.Origin_X) * pImportKoordinaten.VektorY_X + (pPreViewData(i).UntenY - pImportKoordinaten.Origin_Y) * pImportKoordinaten.VektorY_Y + (pPreViewData(i).UntenZ - pImportKoordinaten.Origin_Z) * pImportKoordinaten.VektorY_Z
                pPreViewData(i).UntenX = CSng(tmpKoordinateX)
                pPreViewData(i).UntenY = CSng(tmpKoordinateY)
            Next

        Else

            ' Without preview only identifiers are returned: element i takes entry i of
            ' tmpAufMachFlaechen in Kenn, and the array has one element more than the list, whose
            ' last element keeps its default values.
            ReDim pPreViewData(tmpAufMachFlaechen.Count)
            For i As Integer = 0 To tmpAufMachFlaechen.Count - 1
                Dim tmpKennung As Integer = CInt(tmpAufMachFlaechen(i))
                pPreViewData(i).Kenn = tmpKennung

            Next

        End If

        ' Also reached for an unrecognised processing type, where no helper ran and, in preview
        ' mode, pPreViewData was not resized.
        Return True

    End Function

#End Region

End Class
