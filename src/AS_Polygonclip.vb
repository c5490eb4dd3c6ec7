Imports CyviNor.AS_Panel

Public Class AS_PolygonClip

	Private Class AS_Comparer0 : Implements Collections.Generic.IComparer(Of AS_PolygonClip.AS_Edge)

		Public Function Compare(ByVal thisEdge As AS_PolygonClip.AS_Edge, ByVal thatEdge As AS_PolygonClip.AS_Edge) As Integer Implements System.Collections.Generic.IComparer(Of AS_PolygonClip.AS_Edge).Compare
			If (thisEdge.CurrTopX + thisEdge.CurrBottomX) / 2 < (thatEdge.CurrTopX + thatEdge.CurrBottomX) / 2 Then
				Return -1
			Else
				Return 1
			End If
		End Function

	End Class

	Friend Class AS_LocalMinimum
		Public nextEdge As AS_Edge
		Public prevEdge As AS_Edge
		Public nextLocalMinimum As AS_LocalMinimum
		Public Y As Single
	End Class

	Friend Class AS_Edge

		Public Index As Integer
		Public X As Double
		Public Y As Single
		Public TopX As Double
		Public TopY As Single
		Public BottomX As Double
		Public BottomY As Single
		Public CurrTopX As Double
		Public CurrBottomX As Double
		Public TanAngle As Double

		Public IsHorozontal As Boolean
		Public IsLocalMax As Boolean

		' Eigene Liste
		Public nextInPolyL As AS_Edge
		Public prevInPolyL As AS_Edge

		' Liste mit allen DREIECK-Minima
		Public nextInLocalMinL As AS_Edge

		' Aktiv Edge Liste
		Public nextInAEL As AS_Edge

	End Class

	Private _Scanbeam As New SortedList
	Private _AktiveEgdes As New List(Of AS_Edge)
	Private _MinimaCount As Integer = 0

	Private _Edges As New List(Of AS_Edge)
	Private _ScanBeamTolerance As Double = 0.0001

	Public Sub Clear()
		_Scanbeam = New SortedList
		_Edges = New List(Of AS_Edge)
		_AktiveEgdes = New List(Of AS_Edge)
		_MinimaCount = 0
	End Sub

	Public Sub AddPolygon(ByVal pVertex() As AS_ExportVertex2D, ByVal pIsHole As Boolean)
		Dim tVertex As AS_ExportVertex2D
		Dim tPoyline As New List(Of AS_ExportVertex2D)
		Dim tFaktor As Double = 1.0# / _ScanBeamTolerance

		For I As Integer = 0 To UBound(pVertex) - 1
			tVertex = New AS_ExportVertex2D
			tVertex.X = pVertex(I).X
			' Only Y is snapped to the scan-beam grid, so that scan lines and edge ends compare
			' equal. X keeps full precision.
			tVertex.Y = CLng(pVertex(I).Y * tFaktor) / tFaktor
			PoylineAdd(tVertex, tPoyline)
		Next

		If PoylineClose(tPoyline) = True Then
			PoylineInit(tPoyline)
		End If
	End Sub

	' Die Methode Execute() arbeitet die Y-Werte der Tabelle ScanBeam der Reihe nach ab.
	' Zwischen zwei aufeinanderfolgenden Y-Werten wird aus je zwei aktiven Kanten
	' ein Trapez gebildet und in pSolution abgelegt.
	Public Function Execute(ByVal pSolution As Collections.Generic.List(Of AS_ExportRechteck)) As Boolean
		Dim tRechteck As AS_ExportRechteck
		Dim tThisY As Single = 0
		Dim tNextY As Single = 0
		Dim tScanbeamIndex As Integer = 0
		Dim tMinimum As AS_LocalMinimum = Nothing
		pSolution.Clear()

		' Damit die Tabelle sortiert wird.
		Dim tComparer As New AS_Comparer0

		' Die Y-Werte in Scanbeam sind sortiert und werden nacheinander abgearbeitet
		If ScanbeamPopY(tScanbeamIndex, tThisY, tMinimum) Then
			Do
				' Ending edges must be replaced or removed, and surviving edges moved to tThisY,
				' before the minima at this Y add their new edges at BottomX.
				UpdateActiveEdges(tThisY)
				InsertMinima(tMinimum)

				' The topmost Y only closes the last band, so no trapezoid is built above it.
				If Not ScanbeamPopY(tScanbeamIndex, tNextY, tMinimum) Then Exit Do
				If _AktiveEgdes.Count > 1 Then

					If Not ActiveEdgesAreSorted(tNextY) Then
						_AktiveEgdes.Sort(tComparer)
					End If

					' Edges are paired 0-1, 2-3 and so on after sorting by midpoint. With an odd
					' count, the last edge gets no partner.
					For I As Integer = 0 To _AktiveEgdes.Count - 2 Step 2
						' Liegen Dreiecke nur mit einer Ecke aufeinander, entsteht ein Trapez
						' mit einer Fläche=0. Solche Trapeze werden übersprungen
						If _AktiveEgdes(I + 1).CurrBottomX > _AktiveEgdes(I).CurrBottomX + AS_Static.IdentischToleranz * 2 OrElse _
						   _AktiveEgdes(I + 1).CurrTopX > _AktiveEgdes(I).CurrTopX + AS_Static.IdentischToleranz * 2 Then

							tRechteck = New AS_ExportRechteck

							tRechteck.P0X = _AktiveEgdes(I).CurrBottomX
							tRechteck.P0Y = tThisY
							tRechteck.P1X = _AktiveEgdes(I + 1).CurrBottomX
							tRechteck.P1Y = tThisY
							tRechteck.P2X = _AktiveEgdes(I + 1).CurrTopX
							tRechteck.P2Y = tNextY
							tRechteck.P3X = _AktiveEgdes(I).CurrTopX
							tRechteck.P3Y = tNextY
							pSolution.Add(tRechteck)
						End If

					Next
				End If

				' neuer Y-Wert
				tThisY = tNextY
			Loop
		End If
		Return True
	End Function

	Private Function ScanbeamPopY(ByRef pIndex As Integer, ByRef pY As Single, ByRef pMinimum As AS_LocalMinimum)
		If pIndex > _Scanbeam.Count - 1 Then Return False

		' SortedList keeps keys in ascending order, so walking the index visits Y values from
		' bottom to top. A key added later above the current Y still lands after pIndex and is
		' visited.
		pMinimum = _Scanbeam.GetByIndex(pIndex)
		pY = pMinimum.Y
		pIndex += 1
		Return True
	End Function

	Private Function ActiveEdgesAreSorted(ByVal pY As Single)
		Dim tThisAreSorted As Boolean = True

		For I As Integer = 0 To _AktiveEgdes.Count - 1
			' CurrTopX is each edge's X at the next scan line. The pairing loop below reads it, so
			' this must run even when no sort follows.
			_AktiveEgdes(I).CurrTopX = _AktiveEgdes(I).BottomX + (pY - _AktiveEgdes(I).BottomY) * _AktiveEgdes(I).TanAngle
			If I > 0 Then
				' Sortierung nur für Directly Adjacent-Kanten
				If Not ((_AktiveEgdes(I).CurrTopX + _AktiveEgdes(I).CurrBottomX) / 2 > _
				   (_AktiveEgdes(I - 1).CurrTopX + _AktiveEgdes(I - 1).CurrBottomX) / 2 - AS_Static.IdentischToleranz) Then
					tThisAreSorted = False
				End If
			End If
		Next

		Return tThisAreSorted
	End Function

	Private Sub UpdateActiveEdges(ByVal pY As Single)
		Dim tEdge As AS_Edge

		' Erste Phase der Updates "substituierende Grenzle" und "Kantenentfernung"
		Dim I As Integer = 0
		Do While I < _AktiveEgdes.Count

			tEdge = _AktiveEgdes(I)
			' The edge ends at this Y. Its successor in the same chain takes its slot, which keeps
			' the left/right order of the pairs. I = I - 1 offsets the I + 1 at the end of the
			' loop when an edge is removed.
			If Math.Abs(pY - tEdge.TopY) < _ScanBeamTolerance / 2 Then
				If tEdge.nextInLocalMinL Is Nothing Then
					_AktiveEgdes.RemoveAt(I)
					I = I - 1
				Else
					tEdge = tEdge.nextInLocalMinL
					_AktiveEgdes(I) = tEdge

					' A horizontal edge covers no band, so it is skipped and the edge after it is
					' used.
					If tEdge.IsHorozontal = True Then

						If tEdge.nextInLocalMinL Is Nothing Then
							' Dreieck an einer Spitze (Wenn Dreieck an einer Seite aufliegt gibt es keine Fehler!)

							_AktiveEgdes.RemoveAt(I)
							I = I - 1

						Else
							tEdge = tEdge.nextInLocalMinL
							_AktiveEgdes(I) = tEdge

							tEdge.CurrBottomX = tEdge.BottomX
							InsertYIntoScanbeam(tEdge.TopY)
						End If

					Else
						tEdge.CurrBottomX = tEdge.BottomX
						InsertYIntoScanbeam(tEdge.TopY)
					End If
				End If
			Else

				' X of the edge at pY. Example: BottomX 0, BottomY 0, TanAngle 0.5, pY 4 gives 2.
				tEdge.CurrBottomX = tEdge.BottomX + (pY - tEdge.BottomY) * tEdge.TanAngle
			End If
			I = I + 1
		Loop
	End Sub

	Private Sub InsertMinima(ByVal pMinimum As AS_LocalMinimum)

		' Entries made by InsertYIntoScanbeam carry no edges. They only mark a Y where an edge
		' ends.
		If pMinimum.nextEdge Is Nothing OrElse pMinimum.prevEdge Is Nothing Then Exit Sub

		' Kanten direkt in AkiveEdgeList aufnehmen
		Dim tEdge1 As AS_Edge
		Dim tEdge2 As AS_Edge

		' Several minima can share one Y. Their chain is walked, bounded by the total number of
		' minima.
		For I As Integer = 0 To _MinimaCount - 1
			If Not (pMinimum.nextEdge Is Nothing OrElse pMinimum.prevEdge Is Nothing) Then

				tEdge1 = pMinimum.nextEdge
				' A minimum can start with a horizontal edge. That edge is skipped so the rising
				' edge after it goes into the list.
				If tEdge1.IsHorozontal = True Then
					tEdge1 = tEdge1.nextInLocalMinL
				End If
				InsertIntoAktiveEdges(tEdge1)

				tEdge2 = pMinimum.prevEdge
				InsertIntoAktiveEdges(tEdge2)
			End If

			If pMinimum.nextLocalMinimum Is Nothing Then Exit For

			pMinimum = pMinimum.nextLocalMinimum
		Next

	End Sub

	Private Sub InsertIntoAktiveEdges(ByVal pEdge As AS_Edge)
		pEdge.CurrBottomX = pEdge.BottomX
		_AktiveEgdes.Add(pEdge)
		InsertYIntoScanbeam(pEdge.TopY)
	End Sub

	Private Sub InsertYIntoScanbeam(ByVal pY)
		Dim tFaktor As Double = 1.0# / _ScanBeamTolerance
		Dim tY As Single = 0
		Dim tMinimum As New AS_LocalMinimum

		' Y is rounded to the same grid as in AddPolygon and PoylineInit, so tops and minima at
		' one height share a key. Example: 2.34567 * 10000 = 23456.7, which rounds to 23457 and
		' gives 2.3457.
		tY = CLng(pY * tFaktor) / tFaktor
		tMinimum.Y = tY
		' An existing entry for this key is kept along with its chain of minima. SortedList.Add
		' would throw on a duplicate key.
		If _Scanbeam.ContainsKey(tY) = False Then
			_Scanbeam.Add(tY, tMinimum)
		End If
	End Sub

	' Aus den Punkten wird eine geschlossene verkettete Kantenliste erstellt.
	' Anschließend werden alle lokalen Minima und Maxima ermittelt, die Minima
	' werden in Scanbeam eingetragen (Rundungsfehler werden durch die Toleranz beseitigt)
	Private Sub PoylineInit(ByRef pVertexes As List(Of AS_ExportVertex2D))
		Dim tFaktor As Double = 1.0# / _ScanBeamTolerance
		Dim tP1 As AS_Edge = Nothing
		Dim tP2 As AS_Edge = Nothing
		Dim tP3 As AS_Edge = Nothing
		Dim tP4 As AS_Edge
		Dim tP5 As AS_Edge
		Dim tLocalMinimum As List(Of AS_LocalMinimum)
		Dim tLocalMin As AS_LocalMinimum
		Dim tListMin As AS_LocalMinimum
		Dim tBevorY As Boolean
		Dim tBehindY As Boolean
		Dim tY As Single = 0

		' Verkettete Liste erstellen (neue Linie)
		For I As Integer = 0 To pVertexes.Count - 1
			tP4 = New AS_Edge
			tP4.Index = I
			tP4.X = pVertexes(I).X
			tP4.Y = pVertexes(I).Y
			tP4.IsLocalMax = False

			If I = 0 Then
				tP1 = tP4
			Else
				tP2.nextInPolyL = tP4
				tP4.prevInPolyL = tP2
			End If

			tP2 = tP4
			_Edges.Add(tP4)
		Next

		' Verkettete Liste schließen (neue Linie)
		tP2.nextInPolyL = tP1
		tP1.prevInPolyL = tP2

		' Durchwandern der Linie und ermitteln aller Minima
		tLocalMinimum = New List(Of AS_LocalMinimum)

		tP2 = Nothing
		tP5 = Nothing
		tBehindY = False
		tBevorY = False
		tY = 0
		tP4 = tP1
		For I As Integer = 0 To pVertexes.Count - 1
			tP2 = tP4.nextInPolyL
			tP3 = tP4.prevInPolyL

			' TanAngle für den GPZ-Algorithmus (WIntel der Edge)
			If Math.Abs(tP4.Y - tP2.Y) < _ScanBeamTolerance / 2 Then
				tP4.IsHorozontal = True
			Else
				' TanAngle is dx/dy, the inverse slope, for the edge from this point to the next.
				' The sign of dx/dy is the same whichever end comes first.
				tP4.TanAngle = (tP4.X - tP2.X) / (tP4.Y - tP2.Y)
			End If

			' Minima und Maxima ermitteln
			tBehindY = False
			' A point is a local minimum when it is lower than both neighbours. If the edge to the
			' next point is horizontal, the point after that is compared instead.
			If tP4.Y < tP3.Y - _ScanBeamTolerance / 2 Then
				If tP4.IsHorozontal = True Then

					tP5 = tP2.nextInPolyL
					If tP4.Y < tP5.Y - _ScanBeamTolerance / 2 Then
						tBehindY = True
					End If
				Else
					If tP4.Y < tP2.Y - _ScanBeamTolerance / 2 Then
						tBehindY = True
					End If
				End If
			End If

			If tBehindY = True Then
				tLocalMin = New AS_LocalMinimum
				tLocalMin.nextEdge = tP4
				tLocalMin.prevEdge = tP3
				tY = CLng(tP4.Y * tFaktor) / tFaktor
				tLocalMin.Y = tY
				_MinimaCount = _MinimaCount + 1

				' When the key already exists, this minimum is appended to the end of the chain
				' stored there.
				If _Scanbeam.ContainsKey(tY) = True Then
					tListMin = _Scanbeam.GetByIndex(_Scanbeam.IndexOfKey(tY))

					For J As Integer = 0 To pVertexes.Count
						If tListMin.nextLocalMinimum Is Nothing Then
							tListMin.nextLocalMinimum = tLocalMin
							Exit For
						End If
						tListMin = tListMin.nextLocalMinimum
					Next
				Else
					' neues Minimum in Scanbeam eintragen
					_Scanbeam.Add(tY, tLocalMin)
				End If

				tLocalMinimum.Add(tLocalMin)
			Else
				' Local maxima follow the same rule. They end the edge chains built below.
				If tP4.Y > tP3.Y + _ScanBeamTolerance / 2 Then

					tBevorY = False
					If tP4.IsHorozontal = True Then

						tP5 = tP2.nextInPolyL
						If tP4.Y > tP5.Y + _ScanBeamTolerance / 2 Then
							tBevorY = True
						End If

					Else
						If tP4.Y > tP2.Y + _ScanBeamTolerance / 2 Then
							tBevorY = True
						End If
					End If
					If tBevorY = True Then
						tP4.IsLocalMax = True
					End If

				End If
			End If

			' nächste Kante
			tP4 = tP4.nextInPolyL

		Next

		' Für jedes Minimum werden die beiden Kantenketten bis zum nächsten Maximum
		' verknüpft (nextInLocalMinL) und Unter- und Oberkante jeder Kante gesetzt

		tP1 = Nothing
		For I As Integer = 0 To tLocalMinimum.Count - 1
			tLocalMin = tLocalMinimum(I)

			' Forward chain: each edge runs from its own point up to the next point. The last edge
			' before a maximum has no nextInLocalMinL, so it is removed when its top is reached.
			tP1 = tLocalMin.nextEdge
			For J As Integer = 0 To pVertexes.Count - 1
				tP2 = tP1.nextInPolyL
				tP1.BottomX = tP1.X
				tP1.BottomY = tP1.Y
				tP1.TopX = tP2.X
				tP1.TopY = tP2.Y

				If tP2.IsLocalMax = True Then
					Exit For
				End If

				tP1.nextInLocalMinL = tP2
				tP1 = tP1.nextInPolyL
			Next

			' Backward chain: each edge's bottom is the next point and its top is its own point.
			' The chain stops at the point flagged as a maximum.
			tP1 = tLocalMin.prevEdge
			For J As Integer = 0 To pVertexes.Count - 1
				tP3 = tP1.prevInPolyL
				tP2 = tP1.nextInPolyL

				tP1.BottomX = tP2.X
				tP1.BottomY = tP2.Y
				tP1.TopX = tP1.X
				tP1.TopY = tP1.Y

				If tP1.IsLocalMax = True Then
					Exit For
				End If

				tP1.nextInLocalMinL = tP3
				tP1 = tP1.prevInPolyL
			Next

		Next
	End Sub

	' Die Punkte werden nacheinander der Liste angefügt. Dabei wird geachtet, dass keine
	' identischen Punkte hinzugefügt werden. Liegt der neue Punkt in der Verlängerung der
	' beiden zuletzt eingefügten Punkte, wird der letzte Punkt ersetzt
	Private Sub PoylineAdd(ByVal pVertex As AS_ExportVertex2D, ByRef pVertexes As List(Of AS_ExportVertex2D))
		Dim tVertex As AS_ExportVertex2D
		Dim tAddToLine As Boolean
		Dim tVertex1 As AS_ExportVertex2D

		If pVertexes.Count = 0 Then
			pVertexes.Add(pVertex)
			Exit Sub
		End If

		tVertex = pVertexes(pVertexes.Count - 1)
		' A point within IdentischToleranz of the last point is dropped.
		If Mathe.Distance(tVertex.X, tVertex.Y, pVertex.X, pVertex.Y) > AS_Static.IdentischToleranz Then
			tAddToLine = True

			' prüfen, ob Verlängerung oder neue Linie
			If pVertexes.Count > 1 Then
				tVertex1 = pVertexes(pVertexes.Count - 2)
				' If the new point is in line with the last two, the last point is moved to the
				' new point instead of a point being added.
				If Mathe.IsInLine(tVertex1.X, tVertex1.Y, _
							tVertex.X, tVertex.Y, _
							pVertex.X, pVertex.Y, _
							AS_Static.IdentischToleranz) = True Then

					tVertex.X = pVertex.X
					tVertex.Y = pVertex.Y
					tAddToLine = False

					' letzten Punkt ersetzen
					pVertexes(pVertexes.Count - 1) = tVertex
				End If
			End If

			If tAddToLine = True Then
				pVertexes.Add(pVertex)
			End If
		End If

	End Sub

	' Testen, ob die Linie mindestens 3 Punkte enthält. Sind erster und letzter Punkt identisch,
	' wird der letzte Punkt entfernt. Liegt der erste Punkt auf einer Linie mit dem letzten und
	' dem zweiten Punkt, wird der erste Punkt entfernt
	Public Function PoylineClose(ByRef pVertexes As List(Of AS_ExportVertex2D)) As Boolean
		Dim tFirstVertex As AS_ExportVertex2D
		Dim tLastVertex As AS_ExportVertex2D
		Dim tNextFirstVertex As AS_ExportVertex2D
		Dim tBevorVertex As AS_ExportVertex2D

		' Fewer than three points form no area, and PoylineInit is not called.
		If pVertexes.Count < 3 Then Return False

		tFirstVertex = pVertexes(0)
		tLastVertex = pVertexes(pVertexes.Count - 1)

		' Distanz muss größer als die Toleranz sein
		If Not (Mathe.Distance(tFirstVertex.X, tFirstVertex.Y, tLastVertex.X, tLastVertex.Y) > AS_Static.IdentischToleranz) Then
			pVertexes.RemoveAt(pVertexes.Count - 1)
			If pVertexes.Count < 3 Then Return False
		End If

		' If the first point lies in line with the last and second points, it is removed. The new
		' first and last points are then checked for coincidence again.
		If pVertexes.Count > 3 Then
			' Test, ob der erste Vertex in einer Linie liegt
			tBevorVertex = pVertexes(pVertexes.Count - 1)
			tNextFirstVertex = pVertexes(0)
			tFirstVertex = pVertexes(1)

			If Mathe.IsInLine(tBevorVertex.X, tBevorVertex.Y, _
						tNextFirstVertex.X, tNextFirstVertex.Y, _
						tFirstVertex.X, tFirstVertex.Y, _
						AS_Static.IdentischToleranz) = True Then

				' Ersten Punkt entfernen
				pVertexes.RemoveAt(0)
				If pVertexes.Count > 3 Then

					' Letzten und ersten Punkt auswerten
					tFirstVertex = pVertexes(0)
					tLastVertex = pVertexes(pVertexes.Count - 1)

					If Not (Mathe.Distance(tFirstVertex.X, tFirstVertex.Y, tLastVertex.X, tLastVertex.Y) > AS_Static.IdentischToleranz) Then
						pVertexes.RemoveAt(pVertexes.Count - 1)

						' Mindestens drei Punkte müssen übrig bleiben
						If pVertexes.Count < 3 Then Return False

					End If
				End If
			End If
		End If

		Return True
	End Function

End Class
