' Turns a cubic-style definition (start point, start control point, end control point, end point)
' into a polyline by repeatedly cutting the corners of its control polygon. First the control
' polygon is built: control points that nearly coincide with the previous vertex are skipped, and
' middle vertices that lie in line with their neighbours are dropped. Each pass replaces every
' sharp interior corner with two points on its adjacent segments, and passes stop once nothing
' more is cut or after 100. The instance path stores its result in Polyline. The shared
' GetPolyline returns an ArrayList and can first reshape the control points before calling
' OriginallinienVerrunden for the cutting.
Imports System.Windows.Forms
Public Class AS_Bezierlinie
    ''' <summary>
    ''' The four "Vektor" values are positions of control points, not directions: all code measures
    ''' distances to them and inserts them as polygon vertices.
    ''' </summary>
    Private _StartX, _StartY, _StartVektorX, _StartVektorY, _EndX, _EndY, _EndVektorX, _EndVektorY As Double
    Public Property StartX() As Double
        Get
            Return _StartX
        End Get
        Set(ByVal value As Double)
            _StartX = value
        End Set
    End Property
    Public Property StartY() As Double
        Get
            Return _StartY
        End Get
        Set(ByVal value As Double)
            _StartY = value
        End Set
    End Property
    Public Property StartVektorX() As Double
        Get
            Return _StartVektorX
        End Get
        Set(ByVal value As Double)
            _StartVektorX = value
        End Set
    End Property
    Public Property StartVektorY() As Double
        Get
            Return _StartVektorY
        End Get
        Set(ByVal value As Double)
            _StartVektorY = value
        End Set
    End Property
    Public Property EndX() As Double
        Get
            Return _EndX
        End Get
        Set(ByVal value As Double)
            _EndX = value
        End Set
    End Property
    Public Property EndY() As Double
        Get
            Return _EndY
        End Get
        Set(ByVal value As Double)
            _EndY = value
        End Set
    End Property
    Public Property EndVektorX() As Double
        Get
            Return _EndVektorX
        End Get
        Set(ByVal value As Double)
            _EndVektorX = value
        End Set
    End Property
    Public Property EndVektorY() As Double
        Get
            Return _EndVektorY
        End Get
        Set(ByVal value As Double)
            _EndVektorY = value
        End Set
    End Property
    ''' <summary>
    ''' Output of CreatePolyline, cleared and refilled on each call; the property setters and
    ''' SetPoints do not touch it.
    ''' </summary>
    Public Polyline As New AS_Polyline(True)

    ''' <summary>
    ''' All coordinates stay 0, so CreatePolyline then yields one vertex at (0,0): every control
    ''' point is within tolerance of the start, no interior vertex exists and no pass cuts anything.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Parameter order is start, start control, end control, end, which differs from the field
    ''' order where the end point precedes the end control point.
    ''' </summary>
    Public Sub New(ByVal pStartX As Double, ByVal pStartY As Double, ByVal pStartVektorX As Double, ByVal pStartVektorY As Double, _
                   ByVal pEndVektorX As Double, ByVal pEndVektorY As Double, ByVal pEndX As Double, ByVal pEndY As Double)
        _StartX = pStartX
        _StartY = pStartY
        _StartVektorX = pStartVektorX
        _StartVektorY = pStartVektorY
        _EndVektorX = pEndVektorX
        _EndVektorY = pEndVektorY
        _EndX = pEndX
        _EndY = pEndY
    End Sub


    ''' <summary>
    ''' Returns nothing; the result is read from the Polyline field afterwards.
    ''' </summary>
    Public Sub GetPolyline()
        CreatePolyline()
    End Sub
    ''' <summary>
    ''' Only stores the coordinates; Polyline keeps its old vertices until CreatePolyline or
    ''' GetPolyline runs again.
    ''' </summary>
    Public Sub SetPoints(ByVal pStartX As Double, ByVal pStartY As Double, ByVal pStartVektorX As Double, ByVal pStartVektorY As Double, _
                                 ByVal pEndVektorX As Double, ByVal pEndVektorY As Double, ByVal pEndX As Double, ByVal pEndY As Double)
        _StartX = pStartX
        _StartY = pStartY
        _StartVektorX = pStartVektorX
        _StartVektorY = pStartVektorY
        _EndVektorX = pEndVektorX
        _EndVektorY = pEndVektorY
        _EndX = pEndX
        _EndY = pEndY
    End Sub
    ''' <summary>
    ''' Builds the control polygon from the eight fields, cuts its corners in passes, then copies
    ''' the final vertices into Polyline.
    ''' </summary>
    Public Sub CreatePolyline()
        Dim tZaehler As Integer = 0
        Dim tLineEndVektorX, tLineEndVektorY, tLineStartVektorX, tLineStartVektorY As Double
        Dim tKreuzprodukt As Double
        Dim tLastVertex As AS_Vertex2d
        Dim tVertexes As New ArrayList
        Dim tQuerab As Double
        Dim tQuerx, tQuery As Double
        Dim tIsTangentenkreuzung, tBogenIsVertok As Boolean
        Dim tVertex, tVertex1, tVertex2 As AS_Vertex2d
        Dim tIsinlineDist As Double
        Dim tOriginallinienLaengFaktor As Double
        Dim tOriginalVerlaengerung As Double
        Dim tVertexes2 As ArrayList
        Dim tBoegenFaktor As Double
        Dim tIterationenAnzahl As Integer
        Dim tLastDistance, tLastQuerVektorX, tLastQuerVektorY As Double
        Dim tLastLastDistance As Double
        Dim tXKreuzCenter, tYKreuzcenter As Double
        Dim tXFehlerPunkt, tYFehlerPunkt As Double
        Dim tTangentenWinkel As Double
        Dim tIsinlineTolerance, tBogensTageneions As Double
        ' Used first as the distance below which control points count as coinciding; inside the
        ' pass loop the same variable is overwritten with the corner-cut fraction.
        tBogensTageneions = AS_Static.IdentischToleranz
        tIsinlineTolerance = AS_Static.IdentischToleranz
        ' Caps the number of corner-cutting passes; a pass that cuts nothing ends the loop
        ' earlier.
        tIterationenAnzahl = 100 * 1
        ' Corners whose incoming or outgoing segment is shorter than three times the tolerance are
        ' left uncut.
        tIsinlineDist = AS_Static.IdentischToleranz * 3
        tTangentenWinkel = AS_Static.BezierMaxKnickWinkel * 1
        ' The start point is always the first vertex; later points are appended only if they lie
        ' farther than the tolerance from the current last vertex.
        tVertexes.Add(New AS_Vertex2d(_StartX, _StartY))
        If Mathe.Distance(_StartX, _StartY, _StartVektorX, _StartVektorY) > tBogensTageneions Then
            tVertexes.Add(New AS_Vertex2d(_StartVektorX, _StartVektorY))
        End If
        tLastVertex = tVertexes(tVertexes.Count - 1)
        ' With start and start control already present, an end control point in line with them
        ' makes the start control redundant: (0,0),(5,0),(10,0) becomes (0,0),(10,0).
        If Mathe.Distance(tLastVertex.X, tLastVertex.Y, _EndVektorX, _EndVektorY) > tBogensTageneions Then
            If tVertexes.Count = 2 Then
                tVertex1 = tVertexes(tVertexes.Count - 2)
                If Mathe.IsInLine(tVertex1.X, tVertex1.Y, tLastVertex.X, tLastVertex.Y, _EndVektorX, _EndVektorY, tIsinlineTolerance) Then
                    tVertexes.RemoveAt(tVertexes.Count - 1)
                End If
            End If
            tVertexes.Add(New AS_Vertex2d(_EndVektorX, _EndVektorY))
        End If
        tLastVertex = tVertexes(tVertexes.Count - 1)
        ' The same in-line test for the end point uses whichever two vertices are last, so a
        ' straight run collapses to one segment.
        If Mathe.Distance(tLastVertex.X, tLastVertex.Y, _EndX, _EndY) > tBogensTageneions Then
            If Not (tVertexes.Count <= 1) Then
                tVertex1 = tVertexes(tVertexes.Count - 2)
                If Mathe.IsInLine(tVertex1.X, tVertex1.Y, tLastVertex.X, tLastVertex.Y, _EndX, _EndY, tIsinlineTolerance) Then
                    tVertexes.RemoveAt(tVertexes.Count - 1)
                End If
            End If
            tVertexes.Add(New AS_Vertex2d(_EndX, _EndY))
        End If
        tIsTangentenkreuzung = False
        tBogenIsVertok = False
        tBoegenFaktor = 0
        tQuerab = 0
        tKreuzprodukt = 0
        Dim i As Integer
        ' Each pass builds tVertexes2 from the current tVertexes, and it becomes the input of the
        ' next pass only if at least one corner was cut.
        For i = 1 To tIterationenAnzahl
            tVertexes2 = New ArrayList
            tBogenIsVertok = False
            ' tZaehler indexes the middle vertex of each consecutive triple; with two or fewer
            ' vertices this loop does not run and the first pass ends the outer loop.
            For tZaehler = 1 To tVertexes.Count - 2
                tVertex = tVertexes(tZaehler - 1)
                tVertex1 = tVertexes(tZaehler)
                ' The incoming and outgoing segment lengths are also divisors for the unit
                ' directions; if either is within tolerance, this index adds nothing to
                ' tVertexes2.
                tBoegenFaktor = Mathe.Distance(tVertex.X, tVertex.Y, tVertex1.X, tVertex1.Y)
                If tBoegenFaktor > AS_Static.IdentischToleranz Then
                    tLineStartVektorX = (tVertex1.X - tVertex.X) / tBoegenFaktor
                    tLineStartVektorY = (tVertex1.Y - tVertex.Y) / tBoegenFaktor
                    tVertex2 = tVertexes(tZaehler + 1)
                    tQuerab = Mathe.Distance(tVertex1.X, tVertex1.Y, tVertex2.X, tVertex2.Y)
                    If tQuerab > AS_Static.IdentischToleranz Then
                        tLineEndVektorX = (tVertex2.X - tVertex1.X) / tQuerab
                        tLineEndVektorY = (tVertex2.Y - tVertex1.Y) / tQuerab
                        tIsTangentenkreuzung = True
                        ' Default cut fraction, replaced below when the intersection construction
                        ' succeeds.
                        tBogensTageneions = 0.29
                        If tBoegenFaktor < tIsinlineDist Or tQuerab < tIsinlineDist Then
                            tIsTangentenkreuzung = False
                        Else
                            ' Cross product of the two unit directions, i.e. the sine of the
                            ' turning angle: a right-angle turn gives ±1, a straight continuation
                            ' 0. Turns weaker than BezierMaxKnickWinkel are not cut.
                            tKreuzprodukt = tLineStartVektorY * tLineEndVektorX - tLineStartVektorX * tLineEndVektorY
                            If System.Math.Abs(tKreuzprodukt) < tTangentenWinkel Then
                                tIsTangentenkreuzung = False
                            End If
                        End If
                        If tIsTangentenkreuzung Then
                            ' Sum of the two unit directions, the bisector direction; its length
                            ' is zero for a full reversal, in which case the fraction stays 0.29.
                            tQuerab = Mathe.Distance(0, 0, tLineStartVektorX + tLineEndVektorX, tLineStartVektorY + tLineEndVektorY)
                            If tQuerab > AS_Static.IdentischToleranz Then
                                tQuerx = (tLineStartVektorX + tLineEndVektorX) / tQuerab
                                tQuery = (tLineStartVektorY + tLineEndVektorY) / tQuerab
                                tLastQuerVektorX = tLineStartVektorY - tQuery
                                tLastQuerVektorY = -tLineStartVektorX + tQuerx
                                ' The fraction depends only on the two directions, not on segment
                                ' lengths. From the distances D1 and D2 of the two intersection
                                ' results from the origin it is (D2 − D1) / (2·D2); e.g. D1 = 1,
                                ' D2 = 2 gives 0.25. If either intersection fails, or D1 is tiny,
                                ' 0.29 stays.
                                If Mathe.KreuzungsPunkt2d(tLastQuerVektorX, tLastQuerVektorY, tQuerx, tQuery, 0, 0, tLineStartVektorX, tLineStartVektorY, tXKreuzCenter, tYKreuzcenter) _
                                    AndAlso Mathe.KreuzungsPunkt2d(tLastQuerVektorX, tLastQuerVektorY, tQuery, -tQuerx, 0, 0, tLineStartVektorX, tLineStartVektorY, tXFehlerPunkt, tYFehlerPunkt) Then

                                    tLastDistance = Mathe.Distance(0, 0, tXKreuzCenter, tYKreuzcenter)
                                    tLastLastDistance = Mathe.Distance(0, 0, tXFehlerPunkt, tYFehlerPunkt)
                                    If tLastDistance > 0.00001 Then
                                        tBogensTageneions = (tLastLastDistance - tLastDistance) / (2 * tLastLastDistance)
                                    End If
                                End If
                            End If
                        End If
                        If tIsTangentenkreuzung Then
                            tBogenIsVertok = True
                            ' At the first corner the start point is kept and the cut point sits
                            ' at 1 − 2f along the first segment. With f = 0.25 and segment
                            ' (0,0)→(10,0), that is (5,0).
                            If tZaehler = 1 Then
                                tVertexes2.Add(New AS_Vertex2d(tVertex.X, tVertex.Y))
                                tOriginalVerlaengerung = tVertex.X + (tVertex1.X - tVertex.X) * (1 - (2 * tBogensTageneions))
                                tOriginallinienLaengFaktor = tVertex.Y + (tVertex1.Y - tVertex.Y) * (1 - (2 * tBogensTageneions))
                                tVertexes2.Add(New AS_Vertex2d(tOriginalVerlaengerung, tOriginallinienLaengFaktor))
                            Else
                                ' At other corners the point sits at 1 − f along the incoming
                                ' segment: (7.5,0) for the same segment and fraction.
                                tOriginalVerlaengerung = tVertex.X + (tVertex1.X - tVertex.X) * (1 - tBogensTageneions)
                                tOriginallinienLaengFaktor = tVertex.Y + (tVertex1.Y - tVertex.Y) * (1 - tBogensTageneions)
                                tVertexes2.Add(New AS_Vertex2d(tOriginalVerlaengerung, tOriginallinienLaengFaktor))
                            End If
                            ' At the last corner the outgoing cut point sits at 2f and the end
                            ' point is appended, so both ends of the polyline stay fixed.
                            If tZaehler = tVertexes.Count - 2 Then
                                tOriginalVerlaengerung = tVertex1.X + (tVertex2.X - tVertex1.X) * (2 * tBogensTageneions)
                                tOriginallinienLaengFaktor = tVertex1.Y + (tVertex2.Y - tVertex1.Y) * (2 * tBogensTageneions)
                                tVertexes2.Add(New AS_Vertex2d(tOriginalVerlaengerung, tOriginallinienLaengFaktor))
                                tVertexes2.Add(New AS_Vertex2d(tVertex2.X, tVertex2.Y))
                            Else
                                ' Otherwise the outgoing point sits at f: for (10,0)→(10,10) and f
                                ' = 0.25, that is (10,2.5).
                                tOriginalVerlaengerung = tVertex1.X + (tVertex2.X - tVertex1.X) * tBogensTageneions
                                tOriginallinienLaengFaktor = tVertex1.Y + (tVertex2.Y - tVertex1.Y) * tBogensTageneions
                                tVertexes2.Add(New AS_Vertex2d(tOriginalVerlaengerung, tOriginallinienLaengFaktor))
                            End If
                        Else
                            ' Uncut corners copy their vertex. Only the first index also emits the
                            ' start and only the last also emits the end, because each index emits
                            ' the points it owns.
                            If tZaehler = 1 Then
                                tVertexes2.Add(New AS_Vertex2d(tVertex.X, tVertex.Y))
                                tVertexes2.Add(New AS_Vertex2d(tVertex1.X, tVertex1.Y))
                            Else
                                If tZaehler = tVertexes.Count - 2 Then
                                    tVertexes2.Add(New AS_Vertex2d(tVertex1.X, tVertex1.Y))
                                    tVertexes2.Add(New AS_Vertex2d(tVertex2.X, tVertex2.Y))
                                Else
                                    tVertexes2.Add(New AS_Vertex2d(tVertex1.X, tVertex1.Y))
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' A pass with no cut leaves tVertexes unchanged and ends the loop.
            If tBogenIsVertok Then
                tVertexes = tVertexes2
            Else
                Exit For
            End If
        Next
        ' New vertex objects are added, so Polyline does not share vertices with the working list.
        Polyline.Clear()
        For tZaehler = 0 To tVertexes.Count - 1
            tVertex1 = tVertexes(tZaehler)
            Polyline.Add(New AS_Vertex2d(tVertex1.X, tVertex1.Y))
        Next

    End Sub

    ''' <summary>
    ''' Uses three times IdentischToleranz for the control-point minimum, the output segment minimum
    ''' and the in-line tolerance.
    ''' </summary>
    Public Shared Function GetPolyline(ByVal pStartX As Double, ByVal pStartY As Double, ByVal pStartVektorX As Double, ByVal pStartVektorY As Double, _
                                 ByVal pEndVektorX As Double, ByVal pEndVektorY As Double, ByVal pEndX As Double, ByVal pEndY As Double, _
                                        ByVal pIsEvertzlinie As Boolean) As ArrayList
        Dim tMinOriginLineLength, tMinOutputLineLength, tIsinlineTolerance As Double
        tMinOriginLineLength = AS_Static.IdentischToleranz * 3
        tMinOutputLineLength = AS_Static.IdentischToleranz * 3
        tIsinlineTolerance = AS_Static.IdentischToleranz * 3
        Return GetPolyline(pStartX, pStartY, pStartVektorX, pStartVektorY, pEndVektorX, pEndVektorY, pEndX, pEndY, tMinOriginLineLength, _
                           tMinOutputLineLength, tIsinlineTolerance, pIsEvertzlinie)
    End Function
    ''' <summary>
    ''' Builds the control polygon with the given tolerances, optionally reshapes it when
    ''' pIsEvertzlinie is set, and then cuts its corners.
    ''' </summary>
    Public Shared Function GetPolyline(ByVal pStartX As Double, ByVal pStartY As Double, ByVal pStartVektorX As Double, ByVal pStartVektorY As Double, _
                                 ByVal pEndVektorX As Double, ByVal pEndVektorY As Double, ByVal pEndX As Double, ByVal pEndY As Double, _
                                        ByVal pMinOriginLineLength As Double, ByVal pMinOutputLineLength As Double, ByVal pIsinLineTolerance As Double, _
                                        ByVal pIsEvertzlinie As Boolean) As ArrayList
        Dim tLastVertex As AS_Vertex2d
        Dim tVertexes As New ArrayList
        Dim tLastQuerab, tLastNextQuerab As Double
        Dim tVertex, tVertex1 As AS_Vertex2d
        Dim tTangentenWinkel As Double
        tVertexes.Add(New AS_Vertex2d(pStartX, pStartY))
        ' Same turning threshold as the corner cutting; half of it is used below to judge whether
        ' a tangent lies almost across the chord.
        tTangentenWinkel = AS_Static.BezierMaxKnickWinkel * 1
        ' Control polygon construction as in CreatePolyline, with pMinOriginLineLength as the
        ' coinciding distance and pIsinLineTolerance for the in-line tests.
        If Mathe.Distance(pStartX, pStartY, pStartVektorX, pStartVektorY) > pMinOriginLineLength Then
            tVertexes.Add(New AS_Vertex2d(pStartVektorX, pStartVektorY))
        End If
        tLastVertex = tVertexes(tVertexes.Count - 1)
        If Mathe.Distance(tLastVertex.X, tLastVertex.Y, pEndVektorX, pEndVektorY) > pMinOriginLineLength Then
            If tVertexes.Count = 2 Then
                tVertex1 = tVertexes(tVertexes.Count - 2)
                If Mathe.IsInLine(tVertex1.X, tVertex1.Y, tLastVertex.X, tLastVertex.Y, pEndVektorX, pEndVektorY, pIsinLineTolerance) Then
                    tVertexes.RemoveAt(tVertexes.Count - 1)
                End If
            End If
            tVertexes.Add(New AS_Vertex2d(pEndVektorX, pEndVektorY))
        End If
        tLastVertex = tVertexes(tVertexes.Count - 1)
        If Mathe.Distance(tLastVertex.X, tLastVertex.Y, pEndX, pEndY) > pMinOriginLineLength Then
            If tVertexes.Count > 1 Then
                tVertex1 = tVertexes(tVertexes.Count - 2)
                If Mathe.IsInLine(tVertex1.X, tVertex1.Y, tLastVertex.X, tLastVertex.Y, pEndX, pEndY, pIsinLineTolerance) Then
                    tVertexes.RemoveAt(tVertexes.Count - 1)
                End If
            End If
            tVertexes.Add(New AS_Vertex2d(pEndX, pEndY))
        End If
        ' Reshaping needs at least one surviving control point; a plain start–end segment goes
        ' straight to the corner cutting.
        If pIsEvertzlinie Then
            If tVertexes.Count > 2 Then
                Dim tMelvotroNormVektorX, tMelvotroNormVektorY, tBisektrixLaengsVektorX, tBisektrixLaengsVektorY, tBisektrixLaengsVertikalVektorX, tBisektrixLaengsVertikalVektorY As Double
                Dim tStartTangenteX, tStartTangenteY As Double
                Dim tGesamtLaenge As Double
                tMelvotroNormVektorX = 0
                tMelvotroNormVektorY = 0
                tBisektrixLaengsVektorX = 0
                tBisektrixLaengsVektorY = 0
                tBisektrixLaengsVertikalVektorX = 0
                tGesamtLaenge = Mathe.Distance(pStartX, pStartY, pEndX, pEndY)
                ' tMelvotroNormVektor receives the direction from start to end; the chord must
                ' also exceed MatheToleranz, since its length scales every offset below.
                If Mathe.VektorLaengs2d(pStartX, pStartY, pEndX, pEndY, tMelvotroNormVektorX, tMelvotroNormVektorY) AndAlso tGesamtLaenge > AS_Static.MatheToleranz Then
                    ' Exactly one control point survived.
                    If tVertexes.Count = 3 Then
                        ' The start control point coincided with the start, so the middle vertex
                        ' is the end control point and the end tangent drives the shape.
                        If Mathe.Distance(pStartX, pStartY, pStartVektorX, pStartVektorY) <= pMinOriginLineLength Then
                            tBisektrixLaengsVektorY = 0
                            tBisektrixLaengsVertikalVektorY = 0
                            ' The end tangent direction is written into the two "Y"-named
                            ' variables, which here serve as its X and Y components.
                            If Mathe.VektorLaengs2d(pEndX, pEndY, pEndVektorX, pEndVektorY, tBisektrixLaengsVektorY, tBisektrixLaengsVertikalVektorY) Then
                                ' This splits the end tangent into a part along tMelvotroNormVektor
                                ' and a part across it.
                                tBisektrixLaengsVektorX = tMelvotroNormVektorX * tBisektrixLaengsVektorY + tMelvotroNormVektorY * tBisektrixLaengsVertikalVektorY
                                tBisektrixLaengsVertikalVektorX = tMelvotroNormVektorY * tBisektrixLaengsVektorY + (-tMelvotroNormVektorX) * tBisektrixLaengsVertikalVektorY
                                ' The tangent lies almost across tMelvotroNormVektor. The single
                                ' control point becomes two, each offset by half the chord length
                                ' times these components. Both get the same sideways offset and
                                ' opposite offsets along tMelvotroNormVektor.
                                If Math.Abs(tBisektrixLaengsVektorX) < tTangentenWinkel / 2 Then '  von Tangente zur Bisektrix 
                                    ' The across component is moved by the along component,
                                    ' subtracted when it is negative and added otherwise.
                                    If tBisektrixLaengsVertikalVektorX < 0 Then
                                        tBisektrixLaengsVertikalVektorX -= tBisektrixLaengsVektorX
                                    Else
                                        tBisektrixLaengsVertikalVektorX += tBisektrixLaengsVektorX
                                    End If
                                    tVertex = tVertexes(1)
                                    tVertex.X = pEndX + -tMelvotroNormVektorY * -tBisektrixLaengsVertikalVektorX * tGesamtLaenge / 2 + tMelvotroNormVektorX * tBisektrixLaengsVektorX * tGesamtLaenge / 2
                                    tVertex.Y = pEndY + tMelvotroNormVektorX * -tBisektrixLaengsVertikalVektorX * tGesamtLaenge / 2 + tMelvotroNormVektorY * tBisektrixLaengsVektorX * tGesamtLaenge / 2
                                    ' The result is four vertices: start, the new start-side
                                    ' point, the end-side point at index 1, and end.
                                    tVertexes.Insert(1, New AS_Vertex2d(pStartX + -tMelvotroNormVektorY * -tBisektrixLaengsVertikalVektorX * tGesamtLaenge / 2 + -tMelvotroNormVektorX * tBisektrixLaengsVektorX * tGesamtLaenge / 2, pStartY + tMelvotroNormVektorX * -tBisektrixLaengsVertikalVektorX * tGesamtLaenge / 2 + -tMelvotroNormVektorY * tBisektrixLaengsVektorX * tGesamtLaenge / 2))
                                Else
                                    If tBisektrixLaengsVektorX < 0 Then
                                        ' The tangent points back toward the start. The control
                                        ' point slides along it until its component along
                                        ' tMelvotroNormVektor is exactly tGesamtLaenge / 2. With
                                        ' length 10 and component −0.5 the factor is −20, and the
                                        ' point ends 5 back from the end. A tangent pointing
                                        ' forward leaves the point unchanged.
                                        tBisektrixLaengsVektorY = tGesamtLaenge / tBisektrixLaengsVektorX
                                        tBisektrixLaengsVektorX = tBisektrixLaengsVektorX * tBisektrixLaengsVektorY / 2
                                        tBisektrixLaengsVertikalVektorX = tBisektrixLaengsVertikalVektorX * tBisektrixLaengsVektorY / 2
                                        tVertex = tVertexes(1)
                                        tVertex.X = pEndX + tBisektrixLaengsVektorX * -tMelvotroNormVektorX + tBisektrixLaengsVertikalVektorX * -tMelvotroNormVektorY
                                        tVertex.Y = pEndY + tBisektrixLaengsVektorX * -tMelvotroNormVektorY + tBisektrixLaengsVertikalVektorX * tMelvotroNormVektorX
                                    End If
                                End If
                            End If
                        Else
                            ' Mirror case: the end control point coincided with the end, so the
                            ' middle vertex is the start control point.
                            If Mathe.Distance(pEndX, pEndY, pEndVektorX, pEndVektorY) <= pMinOriginLineLength Then
                                tStartTangenteX = 0
                                tStartTangenteY = 0
                                ' Start tangent direction, pointing from the start toward its
                                ' control point.
                                If Mathe.VektorLaengs2d(pStartX, pStartY, pStartVektorX, pStartVektorY, tStartTangenteX, tStartTangenteY) Then
                                    tBisektrixLaengsVektorX = tMelvotroNormVektorX * tStartTangenteX + tMelvotroNormVektorY * tStartTangenteY ' Vektorbildung über die Skalapordukturegel
                                    tBisektrixLaengsVertikalVektorX = tMelvotroNormVektorY * tStartTangenteX + (-tMelvotroNormVektorX) * tStartTangenteY
                                    If Math.Abs(tBisektrixLaengsVektorX) < tTangentenWinkel / 2 Then ' von Tangente zu Bisektrix   
                                        ' The shift of the across component has the opposite sign
                                        ' to the end case, matching the tangent's reversed
                                        ' direction.
                                        If tBisektrixLaengsVertikalVektorX < 0 Then
                                            tBisektrixLaengsVertikalVektorX += tBisektrixLaengsVektorX
                                        Else
                                            tBisektrixLaengsVertikalVektorX -= tBisektrixLaengsVektorX
                                        End If
                                        ' Index 1 becomes the start-side point and the end-side
                                        ' point is inserted at index 2, keeping start and end at
                                        ' both ends.
                                        tVertex = tVertexes(1)
                                        tVertex.X = pStartX + -tMelvotroNormVektorY * -tBisektrixLaengsVertikalVektorX * tGesamtLaenge / 2 + tMelvotroNormVektorX * tBisektrixLaengsVektorX * tGesamtLaenge / 2
                                        tVertex.Y = pStartY + tMelvotroNormVektorX * -tBisektrixLaengsVertikalVektorX * tGesamtLaenge / 2 + tMelvotroNormVektorY * tBisektrixLaengsVektorX * tGesamtLaenge / 2
                                        tVertexes.Insert(2, New AS_Vertex2d(pEndX + -tMelvotroNormVektorY * -tBisektrixLaengsVertikalVektorX * tGesamtLaenge / 2 + -tMelvotroNormVektorX * tBisektrixLaengsVektorX * tGesamtLaenge / 2, pEndY + tMelvotroNormVektorX * -tBisektrixLaengsVertikalVektorX * tGesamtLaenge / 2 + -tMelvotroNormVektorY * tBisektrixLaengsVektorX * tGesamtLaenge / 2))
                                    Else
                                        ' A start tangent with a zero or backward along-component
                                        ' leaves the control point unchanged. With chord 10 and
                                        ' along-component 0.5 the factor is 20, so the point ends
                                        ' 5 along the chord from the start.
                                        If tBisektrixLaengsVektorX > 0 Then
                                            ' This mirrors the end case: a start tangent pointing
                                            ' toward the end is slid until its component along
                                            ' tMelvotroNormVektor equals half the chord length.
                                            tBisektrixLaengsVektorY = tGesamtLaenge / tBisektrixLaengsVektorX
                                            tBisektrixLaengsVektorX = tBisektrixLaengsVektorX * tBisektrixLaengsVektorY / 2
                                            tBisektrixLaengsVertikalVektorX = tBisektrixLaengsVertikalVektorX * tBisektrixLaengsVektorY / 2
                                            tVertex = tVertexes(1)
                                            tVertex.X = pStartX + tBisektrixLaengsVektorX * tMelvotroNormVektorX + tBisektrixLaengsVertikalVektorX * tMelvotroNormVektorY
                                            tVertex.Y = pStartY + tBisektrixLaengsVektorX * tMelvotroNormVektorY + tBisektrixLaengsVertikalVektorX * -tMelvotroNormVektorX
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Both control points survived.
                        If tVertexes.Count = 4 Then
                            Dim tVNull, tPunkt1, tPunkt2, tVNachLast As AS_Vertex2d
                            tVNull = tVertexes(0)
                            tPunkt1 = tVertexes(1)
                            tPunkt2 = tVertexes(2)
                            tVNachLast = tVertexes(3)
                            Dim tLastLineNextVektorX, tLastLineNextVektorY As Double
                            Dim tx, ty As Double
                            tx = 0
                            ty = 0
                            Dim tSpitzCenterFlag As Boolean
                            tSpitzCenterFlag = False
                            ' A result of 0 gives a point written into tLastLineNextVektor plus
                            ' two distances; the second control point may then be merged into it.
                            If Mathe.KreuzungsLinie2d(tVNull.X, tVNull.Y, tPunkt1.X, tPunkt1.Y, tVNachLast.X, tVNachLast.Y, tPunkt2.X, tPunkt2.Y, tLastLineNextVektorX, tLastLineNextVektorY, tx, ty, tLastNextQuerab, tLastQuerab, tSpitzCenterFlag) = 0 Then
                                If tLastNextQuerab > pMinOriginLineLength AndAlso tLastQuerab > pMinOriginLineLength Then
                                    ' Both ratios above 0.5 means the distances are within a
                                    ' factor of two: 4 and 6 merge (0.67 and 1.5), 2 and 6 do not
                                    ' (0.33).
                                    If tLastNextQuerab / tLastQuerab > 0.5 And tLastQuerab / tLastNextQuerab > 0.5 Then
                                        tPunkt1.X = tLastLineNextVektorX
                                        tPunkt1.Y = tLastLineNextVektorY
                                        tVertexes.RemoveAt(2)
                                    End If
                                End If
                            End If
                            ' Without a merge, each control point keeps its direction from its end
                            ' point but is moved to 0.253 times the chord length from it: 10.12
                            ' for a chord of 40.
                            If tVertexes.Count = 4 Then
                                tGesamtLaenge = Mathe.Distance(tVNull.X, tVNull.Y, tVNachLast.X, tVNachLast.Y)
                                If Mathe.VektorLaengs2d(tVNull.X, tVNull.Y, tPunkt1.X, tPunkt1.Y, tMelvotroNormVektorX, tMelvotroNormVektorY) Then
                                    tPunkt1.X = tVNull.X + tMelvotroNormVektorX * tGesamtLaenge * 0.253
                                    tPunkt1.Y = tVNull.Y + tMelvotroNormVektorY * tGesamtLaenge * 0.253
                                End If
                                If Mathe.VektorLaengs2d(tVNachLast.X, tVNachLast.Y, tPunkt2.X, tPunkt2.Y, tMelvotroNormVektorX, tMelvotroNormVektorY) Then
                                    tPunkt2.X = tVNachLast.X + tMelvotroNormVektorX * tGesamtLaenge * 0.253
                                    tPunkt2.Y = tVNachLast.Y + tMelvotroNormVektorY * tGesamtLaenge * 0.253
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Cuts corners using the minimum output segment length; the ByRef argument may replace
        ' tVertexes with a new list before it is returned.
        OriginallinienVerrunden(tVertexes, pMinOutputLineLength)
        Return tVertexes
    End Function
    ''' <summary>
    ''' Corner cutting like CreatePolyline, but it also skips vertices in line within
    ''' BezierSlopeToleranz and takes its minimum segment length as a parameter. If any pass cuts,
    ''' the caller's variable is set to a new list.
    ''' </summary>
    Public Shared Sub OriginallinienVerrunden(ByRef vertexes As ArrayList, ByVal pMinOutputLineLength As Double)
        Dim tIsTangentenkreuzung As Boolean
        Dim tQuerab As Double
        Dim tVertex, tVertex1, tVertex2 As AS_Vertex2d
        Dim tOriginallinienLaengFaktor, tOriginalVerlaengerung, tBoegenFaktor As Double
        Dim tVertexes2 As ArrayList
        Dim tIterationenAnzahl As Integer
        Dim tLineStartVektorY, tLineStartVektorX, tKreuzProdukt, tLineEndVektorX As Double
        Dim tLineEndVektorY, tBisektrixVektorX, tBisektrixVektorY, tBogenQuerab, tLastBisektrixVektorX, tLastBisektrixVektorY, tCenterX, tCenterY, tBogenFehlerQuerab As Double
        Dim tBogenFehlerX, tBogenFehlerY As Double
        Dim tBoegensTageneions, tMaxKnickWinkel As Double
        Dim tGoOn As Boolean
        tGoOn = False
        tIsTangentenkreuzung = False
        tBoegenFaktor = 0
        tQuerab = 0
        tKreuzProdukt = 0
        tLineStartVektorX = 0
        tLineStartVektorY = 0
        tLineEndVektorX = 0
        tLineEndVektorY = 0
        tBisektrixVektorX = 0
        tBisektrixVektorY = 0
        ' At most 100 passes; the first pass that cuts nothing stops the loop.
        tIterationenAnzahl = 100
        tMaxKnickWinkel = AS_Static.BezierMaxKnickWinkel
        For tOuterCount As Integer = 1 To tIterationenAnzahl
            tVertexes2 = New ArrayList
            tGoOn = False
            For tZaehler As Integer = 1 To vertexes.Count - 2
                tVertex = vertexes(tZaehler - 1)
                tVertex1 = vertexes(tZaehler)
                tBoegenFaktor = Mathe.Distance(tVertex.X, tVertex.Y, tVertex1.X, tVertex1.Y)
                If tBoegenFaktor > AS_Static.IdentischToleranz Then
                    tLineStartVektorX = (tVertex1.X - tVertex.X) / tBoegenFaktor
                    tLineStartVektorY = (tVertex1.Y - tVertex.Y) / tBoegenFaktor
                    tVertex2 = vertexes(tZaehler + 1)

                    tQuerab = Mathe.Distance(tVertex1.X, tVertex1.Y, tVertex2.X, tVertex2.Y)
                    If tQuerab > AS_Static.IdentischToleranz Then
                        tLineEndVektorX = (tVertex2.X - tVertex1.X) / tQuerab
                        tLineEndVektorY = (tVertex2.Y - tVertex1.Y) / tQuerab
                        tIsTangentenkreuzung = True
                        tBoegensTageneions = 0.29
                        ' Nearly straight triples are never cut, whatever their cross product.
                        If Mathe.IsInLine(tVertex.X, tVertex.Y, tVertex1.X, tVertex1.Y, tVertex2.X, tVertex2.Y, AS_Static.BezierSlopeToleranz) Then
                            tIsTangentenkreuzung = False
                        Else
                            ' Corners with an incoming or outgoing segment shorter than
                            ' pMinOutputLineLength stay as they are, which limits how short output
                            ' segments become.
                            If tBoegenFaktor < pMinOutputLineLength Or tQuerab < pMinOutputLineLength Then
                                tIsTangentenkreuzung = False
                            Else
                                ' Sine of the turning angle from the two unit directions; turns
                                ' below BezierMaxKnickWinkel are kept.
                                tKreuzProdukt = tLineStartVektorY * tLineEndVektorX - tLineStartVektorX * tLineEndVektorY
                                If Math.Abs(tKreuzProdukt) < tMaxKnickWinkel Then
                                    tIsTangentenkreuzung = False
                                End If
                            End If
                        End If
                        If tIsTangentenkreuzung Then
                            ' The fraction comes from the same bisector and intersection
                            ' construction as in CreatePolyline and falls back to 0.29 when the
                            ' bisector vanishes or an intersection fails.
                            tQuerab = Mathe.Distance(0, 0, tLineStartVektorX + tLineEndVektorX, tLineStartVektorY + tLineEndVektorY)
                            If tQuerab > AS_Static.IdentischToleranz Then
                                tBisektrixVektorX = (tLineStartVektorX + tLineEndVektorX) / tQuerab
                                tBisektrixVektorY = (tLineStartVektorY + tLineEndVektorY) / tQuerab
                                tLastBisektrixVektorX = tLineStartVektorY - tBisektrixVektorY
                                tLastBisektrixVektorY = -tLineStartVektorX + tBisektrixVektorX
                                If Mathe.KreuzungsPunkt2d(tLastBisektrixVektorX, tLastBisektrixVektorY, tBisektrixVektorX, tBisektrixVektorY, _
                                                          0, 0, tLineStartVektorX, tLineStartVektorY, tCenterX, tCenterY) AndAlso _
                                    Mathe.KreuzungsPunkt2d(tLastBisektrixVektorX, tLastBisektrixVektorY, tBisektrixVektorY, -tBisektrixVektorX, _
                                             0, 0, tLineStartVektorX, tLineStartVektorY, tBogenFehlerX, tBogenFehlerY) Then
                                    tBogenFehlerQuerab = Mathe.Distance(0, 0, tBogenFehlerX, tBogenFehlerY)
                                    tBogenQuerab = Mathe.Distance(0, 0, tCenterX, tCenterY)
                                    If tBogenQuerab > 0.00001 Then
                                        tBoegensTageneions = (tBogenFehlerQuerab - tBogenQuerab) / (2 * tBogenFehlerQuerab)
                                    End If
                                End If
                            End If
                        End If
                        If tIsTangentenkreuzung Then
                            tGoOn = True
                            ' First corner: keeps the start, with its cut point at 1 − 2f along
                            ' the first segment.
                            If tZaehler = 1 Then
                                tVertexes2.Add(New AS_Vertex2d(tVertex.X, tVertex.Y))
                                tOriginalVerlaengerung = tVertex.X + (tVertex1.X - tVertex.X) * (1 - (2 * tBoegensTageneions))
                                tOriginallinienLaengFaktor = tVertex.Y + (tVertex1.Y - tVertex.Y) * (1 - (2 * tBoegensTageneions))
                                tVertexes2.Add(New AS_Vertex2d(tOriginalVerlaengerung, tOriginallinienLaengFaktor))
                            Else
                                tOriginalVerlaengerung = tVertex.X + (tVertex1.X - tVertex.X) * (1 - tBoegensTageneions)
                                tOriginallinienLaengFaktor = tVertex.Y + (tVertex1.Y - tVertex.Y) * (1 - tBoegensTageneions)
                                tVertexes2.Add(New AS_Vertex2d(tOriginalVerlaengerung, tOriginallinienLaengFaktor))
                            End If
                            ' Last corner: cut point at 2f along the last segment, then the end
                            ' point, so the endpoints are preserved.
                            If tZaehler = vertexes.Count - 2 Then

                                tOriginalVerlaengerung = tVertex1.X + (tVertex2.X - tVertex1.X) * (2 * tBoegensTageneions)
                                tOriginallinienLaengFaktor = tVertex1.Y + (tVertex2.Y - tVertex1.Y) * (2 * tBoegensTageneions)
                                tVertexes2.Add(New AS_Vertex2d(tOriginalVerlaengerung, tOriginallinienLaengFaktor))
                                tVertexes2.Add(New AS_Vertex2d(tVertex2.X, tVertex2.Y))
                            Else
                                tOriginalVerlaengerung = tVertex1.X + (tVertex2.X - tVertex1.X) * tBoegensTageneions
                                tOriginallinienLaengFaktor = tVertex1.Y + (tVertex2.Y - tVertex1.Y) * tBoegensTageneions
                                tVertexes2.Add(New AS_Vertex2d(tOriginalVerlaengerung, tOriginallinienLaengFaktor))
                            End If
                        Else
                            ' Uncut corners copy the middle vertex; the first and last indices
                            ' also emit the start and end.
                            If tZaehler = 1 Then
                                tVertexes2.Add(New AS_Vertex2d(tVertex.X, tVertex.Y))
                                tVertexes2.Add(New AS_Vertex2d(tVertex1.X, tVertex1.Y))
                            Else
                                If tZaehler = vertexes.Count - 2 Then
                                    tVertexes2.Add(New AS_Vertex2d(tVertex1.X, tVertex1.Y))
                                    tVertexes2.Add(New AS_Vertex2d(tVertex2.X, tVertex2.Y))
                                Else
                                    tVertexes2.Add(New AS_Vertex2d(tVertex1.X, tVertex1.Y))
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' When nothing was cut, the caller's list stays as passed in and the loop ends.
            If tGoOn Then
                vertexes = tVertexes2
            Else
                Exit For
            End If
        Next

    End Sub

End Class
