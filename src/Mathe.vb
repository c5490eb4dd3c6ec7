''' <summary>
''' Static geometry and conversion helpers that work on plain coordinates and on the AS_Point2d/3d
''' and AS_Vector2d/3d types: degree-based trigonometry, unit direction vectors, projections,
''' crossings of lines, segments and planes, collinearity and continuity tests, plus number parsing
''' and formatting and a colour table. No state is kept, and the tolerances come from AS_Static. The
''' helpers build on each other. Distance feeds VektorLaengs2d, which supplies unit vectors to
''' KreuzungsPunkt2d, TransformBy and the segment tests. GetNormalVektor and KreuzungsPunktEbene
''' drive the 3D crossings. Several trigonometry and distance results are rounded to Single
''' precision before they come back as Double, so later comparisons go through tolerances rather
''' than exact equality.
''' </summary>
Public Class Mathe

    ''' <summary>
    ''' Straight-line distance between two 2D points given as separate coordinates. The square root
    ''' passes through CSng, so the result carries only Single precision even though the signature
    ''' uses Double. For (0,0) and (3,4) it returns 5.
    ''' </summary>
    Public Shared Function Distance(ByVal p1w As Double, ByVal p1h As Double, ByVal p2w As Double, ByVal p2h As Double) As Double
        Return CSng(Math.Sqrt(Math.Pow(p1h - p2h, 2) + Math.Pow(p1w - p2w, 2)))
    End Function
    ''' <summary>
    ''' Same as Distance but in three dimensions, also rounded to Single precision; for (0,0,0) and
    ''' (1,2,2) it returns 3.
    ''' </summary>
    Public Shared Function Distance3d(ByVal p1X As Double, ByVal p1Y As Double, ByVal p1Z As Double, ByVal p2X As Double, ByVal p2Y As Double, ByVal p2Z As Double) As Double
        Return CSng(Math.Sqrt(Math.Pow(p1X - p2X, 2) + Math.Pow(p1Y - p2Y, 2) + Math.Pow(p1Z - p2Z, 2)))
    End Function
    ''' <summary>
    ''' Direction angle in degrees from (W,H) to (w1,h1), measured from the positive first axis and
    ''' signed by the second, in the range (-180, 180]. Points closer than 0.00001 give 0.
    ''' </summary>
    Public Shared Function GetAngle(ByVal W As Double, ByVal H As Double, ByVal w1 As Double, ByVal h1 As Double) As Double
        Dim length As Double
        length = Distance(W, H, w1, h1)
        If length < 0.00001 Then
            Return 0
        End If
        ' When the normalized rise exceeds 0.1, the angle comes from Arccos of the normalized run,
        ' with its sign taken from the rise. Near the horizontal, arccos is poorly conditioned, so
        ' the else branch uses the arctangent of rise over run instead. Example (0,0) to (1,1):
        ' length 1.414, rise ratio 0.707, Arccos(0.707) = 45, sign +1, result 45.
        If Math.Abs((-H + h1) / length) > 0.1 Then
            Return Arccos((w1 - W) / length) * Math.Sign(Arcsin((-H + h1) / length))
        Else
            ' The run points forward (w1 > W), so the arctangent alone gives the angle, near 0.
            If W < w1 Then Return -Atn((-H + h1) / (W - w1))
            ' The run points backward with a rise that is zero or positive within 0.00001, so the
            ' angle is folded to near +180. Example (0,0) to (-10,0.5): 180 - Atn(0.5 / 10) = 180
            ' - 2.86 = 177.14.
            If h1 > H - 0.00001 Then Return 180 - Atn((-H + h1) / (W - w1))
            ' A backward run with a negative rise folds to near -180.
            Return -180 - Atn((-H + h1) / (W - w1))
        End If
    End Function
    ''' <summary>
    ''' Brings an angle in degrees back towards (-180, 180] when it lies outside that range by more
    ''' than AS_Static.IdentischToleranz; values already inside are returned unchanged.
    ''' </summary>
    Public Shared Function FormatAngle(ByVal pAngle As Double) As Double
        If pAngle < -180 + AS_Static.IdentischToleranz OrElse pAngle > 180 - AS_Static.IdentischToleranz Then
            ' CLng rounds the number of full turns to the nearest integer, with ties to even. So
            ' 450 becomes 450 - 1 * 360 = 90 and -270 becomes -270 + 360 = 90. For 540, 540 / 360
            ' = 1.5 rounds to 2, so the angle lands on -180.
            pAngle = pAngle - (CLng(pAngle / 360) * 360)
            ' Both ends of the range are reported as +180, so the -180 from the example above is
            ' returned as 180.
            If Math.Abs(pAngle - 180) < AS_Static.IdentischToleranz Then Return 180
            If Math.Abs(pAngle + 180) < AS_Static.IdentischToleranz Then Return 180
        End If
        Return pAngle
    End Function
    ''' <summary>
    ''' Arctangent returning degrees, rounded to Single precision.
    ''' </summary>
    Public Shared Function Atn(ByVal a As Double) As Double
        Return CSng(Math.Atan(a) * 180 / Math.PI)
    End Function
    ''' <summary>
    ''' Cos, Tan and Sin below take degrees and return Single-precision results.
    ''' </summary>
    Public Shared Function Cos(ByVal a As Double) As Double
        Return CSng(Math.Cos(a / 180 * Math.PI))
    End Function
    Public Shared Function Tan(ByVal a As Double) As Double
        Return CSng(Math.Tan(a / 180 * Math.PI))
    End Function
    ''' <summary>
    ''' Math.Sin of -π is a tiny non-zero value in floating point, so inputs within 0.0001 of -180
    ''' return an exact 0.
    ''' </summary>
    Public Shared Function Sin(ByVal a As Double) As Double
        If Math.Abs(a + 180) < 0.0001 Then Return 0
        Return CSng(Math.Sin(a / 180 * Math.PI))
    End Function
    ''' <summary>
    ''' Arccos in degrees, built from the identity arccos(a) = 90 - arctan(a / sqrt(1 - a²)). Inputs
    ''' within 0.0001 of 1 give 0, and inputs within 0.0001 of -1 give 180.
    ''' </summary>
    Public Shared Function Arccos(ByVal a As Double) As Double
        If Math.Abs(a - 1) < 0.0001 Then Return 0
        If Math.Abs(a + 1) < 0.0001 Then Return 180
        ' Other inputs where 1 - a² is below 0.0001 give 0 instead of a NaN from the square root
        ' of a negative number. This includes values outside [-1, 1], such as -1.5.
        If -a * a + 1 < 0.0001 Then
            Return 0
        End If
        Return 90 - Atn(a / CSng(Math.Sqrt(-a * a + 1)))
    End Function
    ''' <summary>
    ''' Arcsin in degrees via arctan(a / sqrt(1 - a²)). Inputs within 0.00001 of ±1 give ±90, and
    ''' any other input with 1 - a² below 0.000001 gives 0.
    ''' </summary>
    Public Shared Function Arcsin(ByVal a As Double) As Double
        If Math.Abs(a - 1) < 0.00001 Then Return 90
        If Math.Abs(a + 1) < 0.00001 Then Return -90
        If -a * a + 1 < 0.000001 Then
            Return 0
        End If
        Return Atn(a / CSng(Math.Sqrt(-a * a + 1)))
    End Function

    'Return 1 = Punkt1 and Punkt 2 are identic
    'Return 2 = der 3te Punkt ist colaear
    Public Shared Function GetNormalVektor(ByVal w1 As Double, ByVal h1 As Double, ByVal t1 As Double, _
                                           ByVal w2 As Double, ByVal h2 As Double, ByVal t2 As Double, _
                                           ByVal w3 As Double, ByVal h3 As Double, ByVal t3 As Double, _
                                           ByRef nvw As Double, ByRef nvh As Double, ByRef nvt As Double, ByVal pToleranz As Double) As Integer
        ' Computes the unit normal of the plane through three points and writes it into nvw, nvh,
        ' nvt. With code 1 the outputs are left untouched; with code 2 they hold the unit vector
        ' from point 2 toward point 1; only code 0 delivers a normal. Example: (0,0,0), (1,0,0),
        ' (0,1,0) yields (0,0,1). KreuzungsPunkt3d passes two direction vectors with the origin in
        ' the middle. That turns this into a normalized cross product that also rejects zero or
        ' parallel vectors.
        Dim dw1w2 As Double = w1 - w2
        Dim dh1h2 As Double = h1 - h2
        Dim dt1t2 As Double = t1 - t2
        Dim dw2w3 As Double = w2 - w3
        Dim dh2h3 As Double = h2 - h3
        Dim dt2t3 As Double = t2 - t3
        Dim dw1w3 As Double = w1 - w3
        Dim dh1h3 As Double = h1 - h3
        Dim dt1t3 As Double = t1 - t3
        ' Any pair of points closer than pToleranz leaves the plane undefined, and this is checked
        ' before anything is divided by these lengths.
        Dim length1 As Double = Math.Sqrt(Math.Pow(dw1w2, 2) + Math.Pow(dh1h2, 2) + Math.Pow(dt1t2, 2))
        Dim length2 As Double = Math.Sqrt(Math.Pow(dw2w3, 2) + Math.Pow(dh2h3, 2) + Math.Pow(dt2t3, 2))
        Dim length3 As Double = Math.Sqrt(Math.Pow(dw1w3, 2) + Math.Pow(dh1h3, 2) + Math.Pow(dt1t3, 2))
        If length1 < pToleranz Or length2 < pToleranz Or length3 < pToleranz Then Return 1
        'Verschiebestrecke
        nvw = dw1w2 / length1
        nvh = dh1h2 / length1
        nvt = dt1t2 / length1
        ' length1 is reused as the signed position of point 3 projected onto that line, measured
        ' from point 1.
        length1 = dw1w3 * -nvw + dh1h3 * -nvh + dt1t3 * -nvt
        'Kreuzungspunkt
        Dim Kw As Double = w1 + length1 * nvw
        Dim Kh As Double = h1 + length1 * nvh
        Dim Kt As Double = t1 + length1 * nvt
        Dim abstand As Double = Math.Sqrt(Math.Pow(Kw - w3, 2) + Math.Pow(Kh - h3, 2) + Math.Pow(Kt - t3, 2))
        If Math.Abs(abstand) < pToleranz Then Return 2

        Dim nv1, nv2, nv3 As Double
        ' Cross product of (P1 - P2) and (P2 - P3); for the example, (-1,0,0) × (1,-1,0) =
        ' (0,0,1).
        nv1 = dh1h2 * dt2t3 - dt1t2 * dh2h3
        nv2 = dt1t2 * dw2w3 - dw1w2 * dt2t3
        nv3 = dw1w2 * dh2h3 - dh1h2 * dw2w3
        ' This length is at least the product of two tolerances because of the collinearity check
        ' above, so the divisions below never divide by zero.
        length3 = Math.Sqrt(Math.Pow(nv1, 2) + Math.Pow(nv2, 2) + Math.Pow(nv3, 2))
        nvw = nv1 / length3
        nvh = nv2 / length3
        nvt = nv3 / length3
        Return 0
    End Function
    ''' <summary>
    ''' Intersects the infinite line through Punkt1 along Vektor1 with the line through Punkt2 along
    ''' Vektor2. For parallel lines it returns False with KreuzPunkt set to the origin.
    ''' </summary>
    Public Shared Function KreuzungsPunkt2d(ByVal Punkt1 As AS_Point2d, ByVal Vektor1 As AS_Vector2d, ByVal Punkt2 As AS_Point2d, ByVal Vektor2 As AS_Vector2d, ByRef KreuzPunkt As AS_Point2d) As Boolean
        KreuzPunkt = New AS_Point2d(0.0, 0.0)
        Dim P3w As Double = Punkt2.X + Vektor2.X
        Dim P3h As Double = Punkt2.Y + Vektor2.Y
        Dim l1 As Double
        l1 = (Punkt1.X - Punkt2.X) * Vektor1.Y + (Punkt1.Y - Punkt2.Y) * -Vektor1.X
        Dim l2 As Double
        l2 = (Punkt1.X - P3w) * Vektor1.Y + (Punkt1.Y - P3h) * -Vektor1.X
        If Math.Abs(l1 - l2) < AS_Static.MatheParallelToleranz Then Return False
        ' faktor is the multiple of Vektor2 that leads from Punkt2 to the crossing. Example:
        ' Punkt1 (0,0), Vektor1 (1,0), Punkt2 (2,-1), Vektor2 (0,1) gives l1 = -1, l2 = 0, faktor
        ' 1 and crossing (2,0).
        Dim faktor As Double = l1 / (l1 - l2)
        KreuzPunkt = New AS_Point2d(Punkt2.X - (Punkt2.X - P3w) * faktor, Punkt2.Y - (Punkt2.Y - P3h) * faktor)
        Return True
    End Function
    ''' <summary>
    ''' Intersects two 3D lines, or bounded segments when pLength1 or pLength2 is non-zero, and
    ''' writes pKreuzPunkt only on success. It returns False in four cases: zero, equal or parallel
    ''' direction vectors; lines that share no common plane; and crossings outside either bounded
    ''' length.
    ''' </summary>
    Public Shared Function KreuzungsPunkt3d(ByVal pPunkt1 As AS_Point3d, ByVal pVektor1 As AS_Vector3d, ByVal pLength1 As Double, _
                                            ByVal pPunkt2 As AS_Point3d, ByVal pVektor2 As AS_Vector3d, ByVal pLength2 As Double, _
                                            ByRef pKreuzPunkt As AS_Point3d) As Boolean
        Dim nvw, nvh, nvt As Double
        ' nvw, nvh, nvt become the unit normal of the plane spanned by both direction vectors.
        If Mathe.GetNormalVektor(pVektor1.X, pVektor1.Y, pVektor1.Z, 0, 0, 0, pVektor2.X, pVektor2.Y, pVektor2.Z, nvw, nvh, nvt, AS_Static.IdentischToleranz) = 0 Then
            ' Projecting pPunkt2 onto that normal, relative to pPunkt1, measures how far apart the
            ' two lines sit along it. Only a value near zero means the lines are coplanar and can
            ' meet.
            Dim length1 As Double = Mathe.TransformBy(pPunkt1, New AS_Vector3d(nvw, nvh, nvt), pPunkt2)
            If Math.Abs(length1) < AS_Static.IdentischToleranz Then
                Dim nv2w, nv2h, nv2t As Double
                If Mathe.GetNormalVektor(pVektor1.X, pVektor1.Y, pVektor1.Z, 0, 0, 0, nvw, nvh, nvt, nv2w, nv2h, nv2t, AS_Static.IdentischToleranz) = 0 Then
                    Dim Kp As New AS_Point3d(0, 0, 0)
                    If KreuzungsPunktEbene(pPunkt2, New AS_Vector3d(pVektor2.X, pVektor2.Y, pVektor2.Z), pPunkt1, New AS_Vector3d(nv2w, nv2h, nv2t), Kp) Then
                        ' pt1 and pt2 equal the distances of the crossing along each line only
                        ' when the direction vectors have unit length, so the range tests against
                        ' pLength1 and pLength2 read as distances only then. A length of 0 skips
                        ' the test and treats that line as unbounded.
                        Dim pt1 As Double = Mathe.TransformBy(pPunkt1, New AS_Vector3d(pVektor1.X, pVektor1.Y, pVektor1.Z), Kp)
                        If pLength1 = 0 OrElse (pt1 > -AS_Static.IdentischToleranz AndAlso pt1 < pLength1 + AS_Static.IdentischToleranz) Then
                            Dim pt2 As Double = Mathe.TransformBy(pPunkt2, New AS_Vector3d(pVektor2.X, pVektor2.Y, pVektor2.Z), Kp)
                            If pLength2 = 0 OrElse (pt2 > -AS_Static.IdentischToleranz AndAlso pt2 < pLength2 + AS_Static.IdentischToleranz) Then
                                pKreuzPunkt = Kp
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Finds the line where two planes meet, each plane given by a point and a normal. pKreuzVektor
    ''' is the unit direction of that line; it is set as soon as the normals are usable, even if the
    ''' later step fails. pKreuzPunkt receives a point on the line.
    ''' </summary>
    Public Shared Function KreuzungsEbenenGerade(ByVal pPunkt1 As AS_Point3d, ByVal pVektor1 As AS_Vector3d, _
                                                 ByVal pPunkt2 As AS_Point3d, ByVal pVektor2 As AS_Vector3d, _
                                                 ByRef pKreuzPunkt As AS_Point3d, ByRef pKreuzVektor As AS_Vector3d) As Boolean
        Dim nvw, nvh, nvt As Double
        If Mathe.GetNormalVektor(pVektor1.X, pVektor1.Y, pVektor1.Z, 0, 0, 0, pVektor2.X, pVektor2.Y, pVektor2.Z, nvw, nvh, nvt, AS_Static.IdentischToleranz) = 0 Then
            pKreuzVektor = New AS_Vector3d(nvw, nvh, nvt)
            Dim nv2w, nv2h, nv2t As Double
            ' nv2 lies inside plane 1 and across the intersection direction. A line from pPunkt1
            ' along nv2 therefore stays in plane 1 and must hit plane 2 on the intersection line.
            If Mathe.GetNormalVektor(pVektor1.X, pVektor1.Y, pVektor1.Z, 0, 0, 0, nvw, nvh, nvt, nv2w, nv2h, nv2t, AS_Static.IdentischToleranz) = 0 Then

                If KreuzungsPunktEbene(pPunkt1, New AS_Vector3d(nv2w, nv2h, nv2t), pPunkt2, New AS_Vector3d(pVektor2.X, pVektor2.Y, pVektor2.Z), pKreuzPunkt) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Unit direction from Point1 to Point2. It returns False without touching nvX and nvY when the
    ''' points are closer than AS_Static.MatheToleranz. Example (1,1) to (4,5): length 5, result
    ''' (0.6, 0.8).
    ''' </summary>
    Public Shared Function VektorLaengs2d(ByVal Point1 As AS_Point2d, ByVal Point2 As AS_Point2d, ByRef nvX As Double, ByRef nvY As Double) As Boolean
        Dim length As Double = Mathe.Distance(Point1.X, Point1.Y, Point2.X, Point2.Y)
        If length < AS_Static.MatheToleranz Then Return False
        nvX = (Point2.X - Point1.X) / length
        nvY = (Point2.Y - Point1.Y) / length
        Return True
    End Function
    ''' <summary>
    ''' Coordinate form of the same calculation, with the same tolerance and untouched outputs on
    ''' False.
    ''' </summary>
    Public Shared Function VektorLaengs2d(ByVal Point1X As Double, ByVal Point1Y As Double, ByVal Point2X As Double, ByVal Point2Y As Double, _
                                          ByRef nvX As Double, ByRef nvY As Double) As Boolean
        Dim length As Double = Mathe.Distance(Point1X, Point1Y, Point2X, Point2Y)
        If length < AS_Static.MatheToleranz Then Return False
        nvX = (Point2X - Point1X) / length
        nvY = (Point2Y - Point1Y) / length
        Return True
    End Function
    ''' <summary>
    ''' Also hands back the distance. pLength is written before the tolerance test, so it holds the
    ''' short distance even when False is returned; PointIsOnLine uses that value.
    ''' </summary>
    Public Shared Function VektorLaengs2d(ByVal Point1X As Double, ByVal Point1Y As Double, ByVal Point2X As Double, ByVal Point2Y As Double, _
                                          ByRef nvX As Double, ByRef nvY As Double, ByRef pLength As Double) As Boolean
        pLength = Mathe.Distance(Point1X, Point1Y, Point2X, Point2Y)
        If pLength < AS_Static.MatheToleranz Then Return False
        nvX = (Point2X - Point1X) / pLength
        nvY = (Point2Y - Point1Y) / pLength
        Return True
    End Function
    ''' <summary>
    ''' 3D unit direction with a tolerance chosen by the caller; the outputs stay untouched on
    ''' False.
    ''' </summary>
    Public Shared Function VektorLaengs3d(ByVal Point1 As AS_Point3d, ByVal Point2 As AS_Point3d, ByRef nvX As Double, ByRef nvY As Double, ByRef nvZ As Double, ByVal pToleranz As Double) As Boolean
        Dim length As Double = Mathe.Distance3d(Point1.X, Point1.Y, Point1.Z, Point2.X, Point2.Y, Point2.Z)
        If length < pToleranz Then Return False
        nvX = (Point2.X - Point1.X) / length
        nvY = (Point2.Y - Point1.Y) / length
        nvZ = (Point2.Z - Point1.Z) / length
        Return True
    End Function
    ''' <summary>
    ''' Same as the overload above, also returning the length, which is assigned before the
    ''' tolerance test.
    ''' </summary>
    Public Shared Function VektorLaengs3d(ByVal Point1 As AS_Point3d, ByVal Point2 As AS_Point3d, ByRef nvX As Double, ByRef nvY As Double, ByRef nvZ As Double, ByRef pLendth As Double, ByVal pToleranz As Double) As Boolean
        pLendth = Mathe.Distance3d(Point1.X, Point1.Y, Point1.Z, Point2.X, Point2.Y, Point2.Z)
        If pLendth < pToleranz Then Return False
        nvX = (Point2.X - Point1.X) / pLendth
        nvY = (Point2.Y - Point1.Y) / pLendth
        nvZ = (Point2.Z - Point1.Z) / pLendth
        Return True
    End Function
    ''' <summary>
    ''' Signed overlap of two ranges on one axis, each range given in either order. Positive values
    ''' are the shared length and negative values the gap. Example: [0,5] with [7,3] gives 5 - 3 =
    ''' 2; [0,2] with [5,8] gives 2 - 5 = -3.
    ''' </summary>
    Public Shared Function StreckenUeberlappung2(ByVal Laenge1_Anfang As Double, ByVal Laenge1_Ende As Double, ByVal Laenge2_Anfang As Double, ByVal Laenge2_Ende As Double) As Double
        Dim L1_min, L1_max, L2_min, L2_max As Double
        L1_min = Math.Min(Laenge1_Ende, Laenge1_Anfang)
        L1_max = Math.Max(Laenge1_Ende, Laenge1_Anfang)
        L2_min = Math.Min(Laenge2_Ende, Laenge2_Anfang)
        L2_max = Math.Max(Laenge2_Ende, Laenge2_Anfang)

        Dim Bereich_Anfang As Double = Math.Max(L1_min, L2_min)
        Dim Bereich_Ende As Double = Math.Min(L1_max, L2_max)
        Return Bereich_Ende - Bereich_Anfang
    End Function
    ''' <summary>
    ''' Same overlap, but gaps and ranges that merely touch return 0.
    ''' </summary>
    Public Shared Function StreckenUeberlappung(ByVal Laenge1_Anfang As Double, ByVal Laenge1_Ende As Double, ByVal Laenge2_Anfang As Double, ByVal Laenge2_Ende As Double) As Double
        Dim L1_min, L1_max, L2_min, L2_max As Double
        L1_min = Math.Min(Laenge1_Ende, Laenge1_Anfang)
        L1_max = Math.Max(Laenge1_Ende, Laenge1_Anfang)
        L2_min = Math.Min(Laenge2_Ende, Laenge2_Anfang)
        L2_max = Math.Max(Laenge2_Ende, Laenge2_Anfang)

        Dim Bereich_Anfang As Double = Math.Max(L1_min, L2_min)
        Dim Bereich_Ende As Double = Math.Min(L1_max, L2_max)
        If Bereich_Anfang < Bereich_Ende Then
            Return Bereich_Ende - Bereich_Anfang
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Y of the line through Punkt along Vektor at the given X. It fails for near-vertical
    ''' directions and leaves Y unchanged. Example: Punkt (0,1), Vektor (2,1), X 4 gives Y = 1 + 4 *
    ''' 0.5 = 3.
    ''' </summary>
    Public Shared Function SenkelPunkt2d(ByVal Punkt As AS_Point2d, ByVal Vektor As AS_Vector2d, ByVal X As Double, ByRef Y As Double) As Boolean
        If Math.Abs(Vektor.X) < AS_Static.MatheToleranz Then Return False
        Y = Punkt.Y + (X - Punkt.X) * (Vektor.Y / Vektor.X)
        Return True
    End Function
    ''' <summary>
    ''' Coordinate form of the same vertical lookup.
    ''' </summary>
    Public Shared Function SenkelPunkt2d(ByVal PX As Double, ByVal PY As Double, _
                                         ByVal VekX As Double, ByVal VekY As Double, _
                                         ByVal X As Double, ByRef Y As Double) As Boolean
        If Math.Abs(VekX) < AS_Static.MatheToleranz Then Return False
        Y = PY + (X - PX) * (VekY / VekX)
        Return True
    End Function
    ''' <summary>
    ''' X of the line at the given Y; it fails for near-horizontal directions and leaves X
    ''' unchanged.
    ''' </summary>
    Public Shared Function WaagePunkt2d(ByVal PX As Double, ByVal PY As Double, _
                                         ByVal VekX As Double, ByVal VekY As Double, _
                                         ByVal Y As Double, ByRef X As Double) As Boolean
        If Math.Abs(VekY) < AS_Static.MatheToleranz Then Return False
        X = PX + (Y - PY) * (VekX / VekY)
        Return True
    End Function
    ''' <summary>
    ''' Reflects a coordinate across pAxisX when enabled: axis 5 and value 3 give 7.
    ''' </summary>
    Public Shared Function Mirror(ByVal pX As Double, ByVal pAxisX As Double, ByVal pIsEnabled As Boolean) As Double
        Mirror = pX
        If pIsEnabled Then
            Mirror = pAxisX + (pAxisX - pX)
        End If
    End Function
    ''' <summary>
    ''' Number of equal pieces needed so that no piece exceeds pmaxLength, with the piece length
    ''' returned in pCurrentLength. Example: length 10 and maximum 3 give Fix((10 - tol) / 3) + 1 =
    ''' 4 pieces of 2.5. A negative length is measured by its absolute value.
    ''' </summary>
    Public Shared Function GetTeilung(ByVal pLength As Double, ByVal pmaxLength As Double, ByRef pCurrentLength As Double) As Integer
        Dim Faktor As Double = 1
        pLength = Math.Abs(pLength)
        pCurrentLength = pLength
        ' A length that already fits within tolerance stays one piece.
        If pmaxLength > (pLength - AS_Static.IdentischToleranz) Then
            'OK
        Else
            ' A maximum at or below tolerance, such as 0, is ignored, and the whole length stays
            ' one piece.
            If pmaxLength > AS_Static.IdentischToleranz Then
                ' Subtracting the tolerance keeps exact multiples from gaining an extra piece:
                ' length 9 with maximum 3 gives Fix(2.999...) + 1 = 3, not 4.
                Faktor = Fix((pLength - AS_Static.IdentischToleranz) / pmaxLength) + 1
                pCurrentLength = pLength / Faktor
            End If
        End If
        GetTeilung = CInt(Faktor)
    End Function
    ''' <summary>
    ''' Exchanges two values through Object parameters. Callers pass Double variables, which Visual
    ''' Basic converts on the way in and writes back after the call.
    ''' </summary>
    Public Shared Sub Swap(ByRef v1 As Object, ByRef v2 As Object)
        Dim v As Object = v1
        v1 = v2
        v2 = v
    End Sub
    ''' <summary>
    ''' Mod keeps the sign of the dividend, so -3 Mod 2 is -1 and negative odd numbers are still
    ''' reported as odd.
    ''' </summary>
    Public Shared Function IsNumberOdd(ByVal pInt As Integer) As Boolean
        Return ((pInt Mod 2) <> 0)
    End Function
    ''' <summary>
    ''' Each TransformBy overload projects a point, taken relative to a reference point, onto an
    ''' axis as a dot product. With a unit axis the result is the signed distance along that axis.
    ''' With a perpendicular unit vector it is the signed side offset, which many methods here use.
    ''' </summary>
    Public Shared Function TransformBy(ByVal ReferenzPunktX As Double, ByVal ReferenzPunktY As Double, ByVal ReferenzPunktZ As Double, ByVal Xaxis As AS_Vector3d, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Double
        Return (X - ReferenzPunktX) * Xaxis.X + _
               (Y - ReferenzPunktY) * Xaxis.Y + _
               (Z - ReferenzPunktZ) * Xaxis.Z
    End Function
    ''' <summary>
    ''' 2D form of the projection using the point and vector types.
    ''' </summary>
    Public Shared Function TransformBy(ByVal ReferenzPunkt As AS_Point2d, ByVal Xaxis As AS_Vector2d, ByVal Punkt As AS_Point2d) As Double
        Return (Punkt.X - ReferenzPunkt.X) * Xaxis.X + _
               (Punkt.Y - ReferenzPunkt.Y) * Xaxis.Y
    End Function
    Public Shared Function TransformBy(ByVal ReferenzPunkt As AS_Point3d, ByVal Xaxis As AS_Vector3d, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Double
        Return (X - ReferenzPunkt.X) * Xaxis.X + _
               (Y - ReferenzPunkt.Y) * Xaxis.Y + _
               (Z - ReferenzPunkt.Z) * Xaxis.Z
    End Function
    ''' <summary>
    ''' KreuzungsPunkt3d uses this overload to measure the gap between two lines and the positions
    ''' along them.
    ''' </summary>
    Public Shared Function TransformBy(ByVal ReferenzPunkt As AS_Point3d, ByVal Xaxis As AS_Vector3d, ByVal Punkt As AS_Point3d) As Double
        Return (Punkt.X - ReferenzPunkt.X) * Xaxis.X + _
               (Punkt.Y - ReferenzPunkt.Y) * Xaxis.Y + _
               (Punkt.Z - ReferenzPunkt.Z) * Xaxis.Z
    End Function
    ''' <summary>
    ''' Equality component by component within AS_Static.IdentischToleranz. Vectors that point the
    ''' same way but differ in length are not identical.
    ''' </summary>
    Public Shared Function IsVektorIdent(ByVal pVektor1 As AS_Vector3d, ByVal pVektor2 As AS_Vector3d) As Boolean
        If Math.Abs(pVektor1.X - pVektor2.X) < AS_Static.IdentischToleranz AndAlso _
           Math.Abs(pVektor1.Y - pVektor2.Y) < AS_Static.IdentischToleranz AndAlso _
           Math.Abs(pVektor1.Z - pVektor2.Z) < AS_Static.IdentischToleranz Then Return True
        Return False
    End Function
    Public Shared Function IsVektorIdent(ByVal nv1X As Double, ByVal nv1Y As Double, ByVal nv2X As Double, ByVal nv2Y As Double, ByVal pToleranz As Double) As Boolean
        If Math.Abs(nv1X - nv2X) < pToleranz AndAlso _
           Math.Abs(nv1Y - nv2Y) < pToleranz Then Return True
        Return False
    End Function
    Public Shared Function IsVektorIdent(ByVal pVektor1 As AS_Vector2d, ByVal pVektor2 As AS_Vector2d, ByVal pToleranz As Double) As Boolean
        If Math.Abs(pVektor1.X - pVektor2.X) < pToleranz AndAlso _
           Math.Abs(pVektor1.Y - pVektor2.Y) < pToleranz Then Return True
        Return False
    End Function
    Public Shared Function IsVektorIdent(ByVal pVektor1 As AS_Vector3d, ByVal pVektor2 As AS_Vector3d, ByVal pToleranz As Double) As Boolean
        If Math.Abs(pVektor1.X - pVektor2.X) < pToleranz AndAlso _
           Math.Abs(pVektor1.Y - pVektor2.Y) < pToleranz AndAlso _
           Math.Abs(pVektor1.Z - pVektor2.Z) < pToleranz Then Return True
        Return False
    End Function
    ''' <summary>
    ''' True when the vectors are equal or exact opposites within tolerance, component by component.
    ''' It recognizes parallel vectors only when they have the same length, for example two unit
    ''' vectors.
    ''' </summary>
    Public Shared Function IsVektorInLine(ByVal pVektor1 As AS_Vector3d, ByVal pVektor2 As AS_Vector3d, ByVal pToleranz As Double) As Boolean
        If Math.Abs(pVektor1.X + pVektor2.X) < pToleranz AndAlso _
           Math.Abs(pVektor1.Y + pVektor2.Y) < pToleranz AndAlso _
           Math.Abs(pVektor1.Z + pVektor2.Z) < pToleranz Then Return True
        If Math.Abs(pVektor1.X - pVektor2.X) < pToleranz AndAlso _
           Math.Abs(pVektor1.Y - pVektor2.Y) < pToleranz AndAlso _
           Math.Abs(pVektor1.Z - pVektor2.Z) < pToleranz Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Points on a circle around the origin at equal angular steps, starting at 0 degrees. The loop
    ''' runs from 0 to pCount inclusive, so it returns pCount + 1 points and the last one repeats
    ''' the first at 360 degrees. Example: pCount 4 and radius 2 give about (2,0), (0,2), (-2,0),
    ''' (0,-2), (2,0), with Single rounding from Mathe.Cos and Mathe.Sin.
    ''' </summary>
    Public Shared Function GetCirclePoints(ByVal pCount As Integer, ByVal pRadius As Double) As Collections.ArrayList
        Dim RadWinkel As Double = 0
        Dim Section As Double = 0
        Dim cW As Double = 0
        Dim cH As Double = 0
        Dim Ring As New AS_Point2d

        Dim r As New Collections.ArrayList
        Dim i As Integer
        Section = (360) / pCount
        For i = 0 To pCount
            RadWinkel = i * Section
            Ring = New AS_Point2d(pRadius * Mathe.Cos(RadWinkel), pRadius * Mathe.Sin(RadWinkel))
            r.Add(Ring)
        Next
        Return r
    End Function
    ''' <summary>
    ''' Replaces values above pMaxValueLimit by pMaxValue and values below pMinValueLimit by
    ''' pMinValue; the replacement values need not equal the limits. Example: Limit(120, 100, 90, 0,
    ''' 0) gives 90. The maximum test runs first, so it wins if the limits overlap.
    ''' </summary>
    Public Shared Function Limit(ByVal pValue As Double, ByVal pMaxValueLimit As Double, ByVal pMaxValue As Double, ByVal pMinValueLimit As Double, ByVal pMinValue As Double) As Double
        If pValue > pMaxValueLimit Then
            pValue = pMaxValue
        ElseIf pValue < pMinValueLimit Then
            pValue = pMinValue
        End If
        Limit = pValue
    End Function
    ''' <summary>
    ''' The comparison is strict: a difference exactly equal to pToleranz counts as different.
    ''' </summary>
    Public Shared Function EqualsValue(ByVal pValue1 As Double, ByVal pValue2 As Double, ByVal pToleranz As Double) As Boolean
        If Math.Abs(pValue1 - pValue2) < pToleranz Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Parses user text with Val, which reads the leading numeric part with "." as the decimal
    ''' separator regardless of culture. Commas are turned into points first, so "1,5" gives 1.5.
    ''' Nothing, empty or non-numeric text gives 0, and "1.234,5" stops at the second point and
    ''' gives 1.234.
    ''' </summary>
    Public Shared Function ToDouble(ByVal pText As String) As Double
        If pText Is Nothing Then Return 0
        pText = Trim(pText)
        Return Val(pText.Replace(",", "."))
    End Function
    ''' <summary>
    ''' CInt rounds half to even, so "2,5" gives 2 and "3,5" gives 4.
    ''' </summary>
    Public Shared Function ToInt(ByVal pText As String) As Integer
        If pText Is Nothing Then Return 0
        pText = Trim(pText)
        Return CInt(Val(pText.Replace(",", ".")))
    End Function
    ''' <summary>
    ''' Scales the parsed input by AS_Static.InputFactor into the stored unit; with a factor of
    ''' 0.01, "12,5" becomes 0.125.
    ''' </summary>
    Public Shared Function ToMeterFromInput(ByVal pText As String) As Double
        If pText Is Nothing Then Return 0
        pText = Trim(pText)
        Return Val(pText.Replace(",", ".")) * AS_Static.InputFactor
    End Function
    ''' <summary>
    ''' Inverse of ToMeterFromInput: it divides by AS_Static.InputFactor and rounds to a precision
    ''' chosen by the factor. Select Case compares the Double exactly, so only factors stored as
    ''' exactly 0.001 or 0.01 reach the first two branches. Format writes the current culture's
    ''' decimal separator, and the parsing helpers above accept either comma or point.
    ''' </summary>
    Public Shared Function FormatToInputString(ByVal pValue As Double) As String
        Select Case AS_Static.InputFactor
            Case 0.001
                ' One decimal place: factor 0.001 and value 1.23456 give 1234.56, rounded to
                ' 1234.6.
                Return Format((Math.Round(pValue / AS_Static.InputFactor * 10) / 10), "0.#")
            Case 0.01
                Return Format((Math.Round(pValue / AS_Static.InputFactor * 100) / 100), "0.0#")
            Case Else
                Return Format((Math.Round(pValue / AS_Static.InputFactor * 10000) / 10000), "0.0###")
        End Select
    End Function
    ''' <summary>
    ''' Angles are rounded to three decimals and shown with at least one.
    ''' </summary>
    Public Shared Function FormatToAngleString(ByVal pValue As Double) As String
        Return Format((Math.Round(pValue * 1000) / 1000), "0.0##")
    End Function
    ''' <summary>
    ''' Expresses a vector in the frame whose first axis is the reference vector. X is the component
    ''' along that vector, and Y the component along it turned 90 degrees counter-clockwise.
    ''' Example: reference (0,1) and vector (1,0) give (0,-1). The results are lengths only for a
    ''' unit reference vector.
    ''' </summary>
    Public Shared Sub TransformVector2d(ByVal pReferenzVectorX As Double, ByVal pReferenzVectorY As Double, _
                                        ByVal pVectorX As Double, ByVal pVectorY As Double, _
                                        ByRef pDiffVectorX As Double, ByRef pDiffVectorY As Double)
        pDiffVectorX = TransformBy(0, 0, pReferenzVectorX, pReferenzVectorY, pVectorX, pVectorY)
        pDiffVectorY = TransformBy(0, 0, -pReferenzVectorY, pReferenzVectorX, pVectorX, pVectorY)
    End Sub
    ''' <summary>
    ''' Rounds to p_mm_Nachkomma_Count decimals (0 to 3, anything else 4) before scaling by pFaktor,
    ''' then formats. pNachkommaCount only tells 0 from non-zero: 0 uses a plain conversion from
    ''' Double to String; otherwise up to five decimals are shown, with at least one unless pFaktor
    ''' is 1000. No return type is declared, so the string comes back as Object.
    ''' </summary>
    Public Shared Function ConvertScaledToString(ByVal pValue As Double, ByVal pFaktor As Integer, ByVal p_mm_Nachkomma_Count As Integer, ByVal pNachkommaCount As Integer)
        Dim r As String = ""
        Select Case p_mm_Nachkomma_Count
            Case 0
                ' CLng rounds half to even. Example: 0.4567 with two decimals gives CLng(45.67) =
                ' 46, so 0.46, which pFaktor 1 formats as "0.46".
                pValue = CLng(pValue)
            Case 1
                pValue = CLng(pValue * 10) / 10
            Case 2
                pValue = CLng(pValue * 100) / 100
            Case 3
                pValue = CLng(pValue * 1000) / 1000
            Case Else
                pValue = CLng(pValue * 10000) / 10000
        End Select

        Select Case pNachkommaCount
            Case 0
                r = pValue * pFaktor
            Case Else
                If pFaktor = 1000 Then
                    r = Format(pValue * pFaktor, "0.#####")
                Else
                    r = Format(pValue * pFaktor, "0.0####")
                End If
        End Select
        Return r
    End Function

    ''' <summary>
    ''' Untyped overload: the argument is late bound, and the tangent keeps full Double precision
    ''' instead of the Single rounding of the typed Tan.
    ''' </summary>
    Public Shared Function Tan(ByVal a) As Object
        Return Math.Tan(a / 180 * Math.PI)
    End Function
    ''' <summary>
    ''' Rotates pPoint about pRotationPoint by the angle from pOldVector to pNewVector. The point is
    ''' first expressed in the frame of the old vector (x along, y across) and then rebuilt in the
    ''' frame of the new one; distances are kept only when both vectors have unit length. Example:
    ''' old (1,0), new (0,1) and point (2,0) about the origin give x 2, y 0 and the result (0,2).
    ''' </summary>
    Public Shared Function Rotate(ByVal pRotationPoint As AS_Point2d, ByVal pOldVector As AS_Vector2d, ByVal pPoint As AS_Point2d, ByVal pNewVector As AS_Vector2d) As AS_Point2d
        Dim x As Double = Mathe.TransformBy(pRotationPoint.X, pRotationPoint.Y, pOldVector.X, pOldVector.Y, pPoint.X, pPoint.Y)
        Dim y As Double = Mathe.TransformBy(pRotationPoint.X, pRotationPoint.Y, -pOldVector.Y, pOldVector.X, pPoint.X, pPoint.Y)
        Return New AS_Point2d(pRotationPoint.X + x * pNewVector.X + y * -pNewVector.Y, _
                              pRotationPoint.Y + x * pNewVector.Y + y * pNewVector.X)
    End Function
    ''' <summary>
    ''' Tests two segments for parallelism. It measures the side offsets of the end points of
    ''' segment 3-4 from the line of segment 1-2 and requires them to differ by less than
    ''' pSlopeToleranz. The tolerance is a length, so a longer second segment permits a smaller
    ''' angle.
    ''' </summary>
    Public Shared Function IsSameSlope(ByVal p1X As Double, ByVal p1Y As Double, ByVal p2X As Double, ByVal p2Y As Double, _
                                       ByVal p3X As Double, ByVal p3Y As Double, ByVal p4X As Double, ByVal p4Y As Double, _
                                       ByVal pSlopeToleranz As Double) As Boolean
        Dim VectorX As Double = 0
        Dim VectorY As Double = 0
        Dim pLenth As Double = 0
        ' The segments are swapped so that the longer one becomes the reference line and supplies
        ' the direction.
        If Mathe.Distance(p1X, p1Y, p2X, p2Y) < Mathe.Distance(p3X, p3Y, p4X, p4Y) Then
            Mathe.Swap(p1X, p3X)
            Mathe.Swap(p1Y, p3Y)
            Mathe.Swap(p2X, p4X)
            Mathe.Swap(p2Y, p4Y)
        End If

        ' If even the longer segment is shorter than the tolerance, there is no direction to
        ' compare, and the segments count as parallel.
        If Mathe.VektorLaengs2d(p1X, p1Y, p2X, p2Y, VectorX, VectorY, pLenth) Then
            ' Example: reference (0,0)-(10,0) and other segment (0,1)-(5,1.1) give offsets 1 and
            ' 1.1, a difference of 0.1.
            Dim l1 As Double = (p3X - p1X) * -VectorY + (p3Y - p1Y) * VectorX
            Dim l2 As Double = (p4X - p1X) * -VectorY + (p4Y - p1Y) * VectorX
            If Math.Abs(l1 - l2) < pSlopeToleranz Then
                Return True
            End If
        Else
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' pPrecision is a multiplier, not a step: 2.718 with precision 10 becomes Round(27.18) / 10 =
    ''' 2.7.
    ''' </summary>
    Public Shared Function RoundToPrecision(ByVal pValue As Double, ByVal pPrecision As Double) As Double
        Return Math.Round(pValue * pPrecision) / pPrecision
    End Function
    ''' <summary>
    ''' Checks whether three points lie on one line. The two points farthest apart define the line,
    ''' and the perpendicular offset of the remaining point must be below pSlopeToleranz.
    ''' </summary>
    Public Shared Function IsInLine(ByVal p1X As Double, ByVal p1Y As Double, ByVal p2X As Double, ByVal p2Y As Double, _
                                 ByVal p3X As Double, ByVal p3Y As Double, _
                                 ByVal pSlopeToleranz As Double) As Boolean
        Dim VectorX As Double = 0
        Dim VectorY As Double = 0
        Dim pLenth As Double = 0
        Dim Lenth_P1_P2 As Double = Distance(p1X, p1Y, p2X, p2Y)
        Dim Lenth_P2_P3 As Double = Distance(p2X, p2Y, p3X, p3Y)
        Dim Lenth_P1_P3 As Double = Distance(p1X, p1Y, p3X, p3Y)
        ' The empty first branch keeps the order when P1-P2 is the longest pair. Otherwise, the
        ' point that is not on the longest pair is swapped into the role of P3.
        If Lenth_P1_P2 > Math.Max(Lenth_P2_P3, Lenth_P1_P3) Then
        ElseIf Lenth_P1_P3 > Lenth_P2_P3 Then
            Mathe.Swap(p2X, p3X)
            Mathe.Swap(p2Y, p3Y)
        Else
            Mathe.Swap(p1X, p3X)
            Mathe.Swap(p1Y, p3Y)
        End If

        ' When all points lie within tolerance of each other there is no direction, and they count
        ' as being in line.
        If Mathe.VektorLaengs2d(p1X, p1Y, p2X, p2Y, VectorX, VectorY) Then
            Dim l1 As Double = (p3X - p1X) * -VectorY + (p3Y - p1Y) * VectorX
            If Math.Abs(l1) < pSlopeToleranz Then
                Return True
            End If
        Else
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Collinearity of two segments. As in IsSameSlope, the longer segment is the reference, and
    ''' the offsets of the other segment's ends must differ by less than pSlopeToleranz. Both
    ''' offsets must also be below pToleranz, so that the segment lies on the reference line rather
    ''' than beside it.
    ''' </summary>
    Public Shared Function IsInLine(ByVal p1X As Double, ByVal p1Y As Double, ByVal p2X As Double, ByVal p2Y As Double, _
                                    ByVal p3X As Double, ByVal p3Y As Double, ByVal p4X As Double, ByVal p4Y As Double, _
                                    ByVal pSlopeToleranz As Double, ByVal pToleranz As Double) As Boolean
        Dim VectorX As Double = 0
        Dim VectorY As Double = 0
        Dim pLenth As Double = 0
        If Mathe.Distance(p1X, p1Y, p2X, p2Y) < Mathe.Distance(p3X, p3Y, p4X, p4Y) Then
            Mathe.Swap(p1X, p3X)
            Mathe.Swap(p1Y, p3Y)
            Mathe.Swap(p2X, p4X)
            Mathe.Swap(p2Y, p4Y)
        End If

        If Mathe.VektorLaengs2d(p1X, p1Y, p2X, p2Y, VectorX, VectorY, pLenth) Then
            Dim l1 As Double = (p3X - p1X) * -VectorY + (p3Y - p1Y) * VectorX
            Dim l2 As Double = (p4X - p1X) * -VectorY + (p4Y - p1Y) * VectorX
            If Math.Abs(l1 - l2) < pSlopeToleranz Then
                If Math.Abs(l1) < pToleranz AndAlso Math.Abs(l2) < pToleranz Then Return True
            End If
        Else
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Projection on plain 2D coordinates, used by the segment and crossing routines below.
    ''' </summary>
    Public Shared Function TransformBy(ByVal ReferenzPunktX As Double, ByVal ReferenzPunktY As Double, ByVal XaxisX As Double, ByVal XaxisY As Double, ByVal PunktX As Double, ByVal PunktY As Double) As Double
        TransformBy = (PunktX - ReferenzPunktX) * XaxisX + _
                      (PunktY - ReferenzPunktY) * XaxisY
    End Function
    Public Shared Function TransformBy(ByVal ReferenzPunktX As Double, ByVal ReferenzPunktY As Double, ByVal ReferenzPunktZ As Double, _
                                       ByVal XaxisX As Double, ByVal XaxisY As Double, ByVal XaxisZ As Double, _
                                       ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Double
        TransformBy = (X - ReferenzPunktX) * XaxisX + _
                      (Y - ReferenzPunktY) * XaxisY + _
                      (Z - ReferenzPunktZ) * XaxisZ
    End Function
    ''' <summary>
    ''' Coordinate form of KreuzungsPunkt2d. The outputs are zeroed first, so for parallel lines
    ''' they read (0,0).
    ''' </summary>
    Public Shared Function KreuzungsPunkt2d(ByVal Punkt1X As Double, ByVal Punkt1Y As Double, _
                                            ByVal Vektor1X As Double, ByVal Vektor1Y As Double, _
                                            ByVal Punkt2X As Double, ByVal Punkt2Y As Double, _
                                            ByVal Vektor2X As Double, ByVal Vektor2Y As Double, _
                                            ByRef KreuzPunktX As Double, ByRef KreuzPunktY As Double) As Boolean
        KreuzPunktX = 0
        KreuzPunktY = 0
        Dim P3w As Double = Punkt2X + Vektor2X
        Dim P3h As Double = Punkt2Y + Vektor2Y
        Dim l1 As Double
        l1 = (Punkt1X - Punkt2X) * Vektor1Y + (Punkt1Y - Punkt2Y) * -Vektor1X
        Dim l2 As Double
        l2 = (Punkt1X - P3w) * Vektor1Y + (Punkt1Y - P3h) * -Vektor1X
        If Math.Abs(l1 - l2) < AS_Static.MatheParallelToleranz Then Return False
        Dim faktor As Double = l1 / (l1 - l2)
        KreuzPunktX = Punkt2X - (Punkt2X - P3w) * faktor
        KreuzPunktY = Punkt2Y - (Punkt2Y - P3h) * faktor
        Return True
    End Function
    ''' <summary>Bereite die Kreuzungsberechnung zweier Stecken vor.</summary>
    ''' <param name="pThisStartX">Strecke 1 Start X</param>
    ''' <param name="pThisStartY">Strecke 1 Start Y</param>
    ''' <param name="pThisEndX">Strecke 1 Ende X</param>
    ''' <param name="pThisEndY">Strecke 1 Ende Y</param>
    ''' <param name="pThatStartX">Strecke 2 Start X</param>
    ''' <param name="pThatStartY">Strecke 2 Start Y</param>
    ''' <param name="pThatEndX">Strecke 2 Ende X</param>
    ''' <param name="pThatEndY">Strecke 2 Ende Y</param>
    ''' <param name="pKreuzPunktX">KreuzungsPunkt X</param>
    ''' <param name="pKreuzPunktY">Kreuzungspunkt Y</param>
    ''' <param name="pThisLineLength">Laenge der Strecke 1</param>
    ''' <param name="pThatLineLength">Laenge der Strecke 2</param>
    ''' <param name="pThisDistance">StreckenAnfang 1 bis Kreuzpunkt</param>
    ''' <param name="pThatDistance">StreckenAnfang 2 bis Kreuzpunkt</param>
    ''' <param name="pIsOnBothLinies">Der Kreuzpunkt ist ein Punkt der Beiden Strecken</param>
    ''' <returns>Return = 0 Kein Fehler
    '''          Return = 1 Keine Streckenverbindung zwischen ThisStart und ThisEnd
    '''          Return = 2 Keine Streckenverbindung zwischen ThatStart und ThatEnd
    '''          Return = 3 Keine Kreuzung zwischen den beiden Strecken</returns>
    Public Shared Function KreuzungsLinie2d(ByVal pThisStartX As Double, ByVal pThisStartY As Double, _
                                            ByVal pThisEndX As Double, ByVal pThisEndY As Double, _
                                            ByVal pThatStartX As Double, ByVal pThatStartY As Double, _
                                            ByVal pThatEndX As Double, ByVal pThatEndY As Double, _
                                            ByRef pKreuzPunktX As Double, ByRef pKreuzPunktY As Double, _
                                            ByRef pThisLineLength As Double, ByRef pThatLineLength As Double, _
                                            ByRef pThisDistance As Double, ByRef pThatDistance As Double, _
                                            ByRef pIsOnBothLinies As Boolean) As Integer
        ' Builds unit vectors and lengths for both segments, finds where their infinite lines
        ' cross, and reports how far along each segment that point lies. Return 0 only means that
        ' a crossing exists; pIsOnBothLinies tells whether it lies within both segments. Example:
        ' segments (0,0)-(10,0) and (5,-5)-(5,5) cross at (5,0) at distances 5 and 5, so the flag
        ' is set.
        Dim fehler As Integer = 0
        Dim nvThisX As Double = 0
        Dim nvThisY As Double = 0
        Dim nvThatX As Double = 0
        Dim nvThatY As Double = 0
        pIsOnBothLinies = False
        'vektor Strecke 1
        If Not VektorLaengs2d(pThisStartX, pThisStartY, pThisEndX, pThisEndY, nvThisX, nvThisY, pThisLineLength) Then Return 1
        'vektor Strecke 2
        If Not VektorLaengs2d(pThatStartX, pThatStartY, pThatEndX, pThatEndY, nvThatX, nvThatY, pThatLineLength) Then Return 2
        'Kreuzungspunkt Strecke 1 ** Strecke 2
        If Not KreuzungsPunkt2d(pThisStartX, pThisStartY, nvThisX, nvThisY, _
                                pThatStartX, pThatStartY, nvThatX, nvThatY, _
                                pKreuzPunktX, pKreuzPunktY) Then Return 3
        'SreckenAnfang 1 bis Kreuzpunkt
        pThisDistance = TransformBy(pThisStartX, pThisStartY, nvThisX, nvThisY, pKreuzPunktX, pKreuzPunktY)
        ' Both direction vectors have unit length here, so the projections are true distances from
        ' each start point.
        pThatDistance = TransformBy(pThatStartX, pThatStartY, nvThatX, nvThatY, pKreuzPunktX, pKreuzPunktY)
        ' The window accepts a crossing up to the tolerance before the start but ends the
        ' tolerance short of each segment's end.
        If (pThisDistance > -AS_Static.IdentischToleranz) AndAlso (pThisDistance < pThisLineLength - AS_Static.IdentischToleranz) Then
            If (pThatDistance > -AS_Static.IdentischToleranz) AndAlso (pThatDistance < pThatLineLength - AS_Static.IdentischToleranz) Then
                pIsOnBothLinies = True
            End If
        End If
        Return fehler
    End Function
    ''' <summary>Bereite die Kreuzungsberechnung einer Strecke und einer Geraden vor.</summary>
    ''' <param name="pLineStartX">Start X der Strecke</param>
    ''' <param name="pLineStartY">Start Y der Strecke</param>
    ''' <param name="pLineEndX">Ende  X der Strecke</param>
    ''' <param name="pLineEndY">Ende  Y der Strecke</param>
    ''' <param name="pGeradePointX">Stützpunkt  X der Gerade</param>
    ''' <param name="pGeradePointY">Stützpunkt  Y der Gerade</param>
    ''' <param name="pGeradeNvX">Richtungsvektor  X der Gerade</param>
    ''' <param name="pGeradeNvY">Richtungsvektor  Y der Geraden</param>
    ''' <param name="pKreuzPunktX">Kreuzpunkt  X des Schnittes</param>
    ''' <param name="pKreuzPunktY">Kreuzpunkt  Y  des Schnittes</param>
    ''' <param name="pLineLength">Länge der Strecke</param>
    ''' <param name="pLineDistance">Distanz vom Start der Strecke bis zum KreuzPunkt</param>
    ''' <param name="pGeradeDistance">Distanz vom Stütz Punkt der Gerade bis zum KreuzPunkt</param>
    ''' <param name="pIsOnLinies">Der Kreuzpunkt liegt in der Strecke</param>
    ''' <returns>Fehlercode Return = 0 Kein Fehler
    '''                      Return = 1 Keine Streckenverbindung zwischen ThisStart und ThisEnd
    '''                      Return = 2 Keine Kreuzung zwischen der Strecke und Geraden</returns>
    Public Shared Function KreuzungsLinie_Gerade2d(ByVal pLineStartX As Double, ByVal pLineStartY As Double, _
                                                   ByVal pLineEndX As Double, ByVal pLineEndY As Double, _
                                                   ByVal pGeradePointX As Double, ByVal pGeradePointY As Double, _
                                                   ByVal pGeradeNvX As Double, ByVal pGeradeNvY As Double, _
                                                   ByRef pKreuzPunktX As Double, ByRef pKreuzPunktY As Double, _
                                                   ByRef pLineLength As Double, ByRef pLineDistance As Double, _
                                                   ByRef pGeradeDistance As Double, ByRef pIsOnLinies As Boolean) As Integer
        ' Same idea for a segment and an infinite line given by a point and a direction.
        ' pGeradeDistance is a distance only when that direction is a unit vector, because it is
        ' not normalized here. Only the segment range decides pIsOnLinies.
        Dim fehler As Integer = 0
        Dim nvThisX As Double = 0
        Dim nvThisY As Double = 0
        pIsOnLinies = False
        'vektor Strecke
        If Not VektorLaengs2d(pLineStartX, pLineStartY, pLineEndX, pLineEndY, nvThisX, nvThisY, pLineLength) Then Return 1
        'Kreuzungspunkt Strecke  ** Gerade
        If Not KreuzungsPunkt2d(pLineStartX, pLineStartY, nvThisX, nvThisY, _
                                pGeradePointX, pGeradePointY, pGeradeNvX, pGeradeNvY, _
                                pKreuzPunktX, pKreuzPunktY) Then Return 2
        'SreckenAnfang bis Kreuzpunkt
        pLineDistance = TransformBy(pLineStartX, pLineStartY, nvThisX, nvThisY, pKreuzPunktX, pKreuzPunktY)
        pGeradeDistance = TransformBy(pGeradePointX, pGeradePointY, pGeradeNvX, pGeradeNvY, pKreuzPunktX, pKreuzPunktY)
        If (pLineDistance > -AS_Static.IdentischToleranz) AndAlso (pLineDistance < pLineLength - AS_Static.IdentischToleranz) Then
            pIsOnLinies = True
        End If
        Return fehler
    End Function
    ''' <summary>Prüft die Stetikeit zweier Strecken
    ''' <para>Überbrückt werden nur sehr kleine Winkel.</para></summary>
    ''' <param name="pPoint1X">Start X der Strecke 1</param>
    ''' <param name="pPoint1Y">Start Y der Strecke 1 </param>
    ''' <param name="pPoint2X">Start X der Strecke 2</param>
    ''' <param name="pPoint2Y">Start Y der Strecke 1</param>
    ''' <param name="pPoint3X">Ende  X der Strecke 2</param>
    ''' <param name="pPoint3Y">Ende Y der Strecke 2</param>
    ''' <param name="pPoint4X">Ende X der Strecke 1</param>
    ''' <param name="pPoint4Y">Ende Y der Strecke 1</param>
    ''' <returns>Return = 0 Strecken sind stetig
    '''          Return = 1 Punkt 1 und Punkt 2 sind identisch
    '''          Return = 2 Punkt 2 und Punkt 3 sind identisch
    '''          Return = 3 Punkt 3 und Punkt 4 sind identisch
    '''          Return = 4 Die Strecken sind nicht stetig</returns>
    Public Shared Function IsStetig(ByVal pPoint1X As Double, ByVal pPoint1Y As Double, _
                                    ByVal pPoint2X As Double, ByVal pPoint2Y As Double, _
                                    ByVal pPoint3X As Double, ByVal pPoint3Y As Double, _
                                    ByVal pPoint4X As Double, ByVal pPoint4Y As Double) As Integer
        ' Checks that three consecutive segments 1→2→3→4 all turn the same way. Each turn is
        ' measured as the component of the next unit direction along the right-hand normal of the
        ' previous one. Both turns must exceed AS_Static.ParallelToleranz with the same sign.
        ' Example: (0,0), (1,0), (1,1), (0,1) give -1 twice, so 0 is returned; a straight
        ' continuation or a turn the other way returns 4.
        Dim fehler As Integer = 0
        Dim nvThisX As Double = 0
        Dim nvThisY As Double = 0
        Dim nvThatX As Double = 0
        Dim nvThatY As Double = 0
        Dim nv1X As Double = 0
        Dim nv1Y As Double = 0
        Dim nv2X As Double = 0
        Dim nv2Y As Double = 0
        'vektor This 1 --> 2
        If Not VektorLaengs2d(pPoint1X, pPoint1Y, pPoint2X, pPoint2Y, nvThisX, nvThisY) Then Return 1
        'vektor This 2 --> 3
        If Not VektorLaengs2d(pPoint2X, pPoint2Y, pPoint3X, pPoint3Y, nvThatX, nvThatY) Then Return 2
        'vektor That
        If Not VektorLaengs2d(pPoint3X, pPoint3Y, pPoint4X, pPoint4Y, nv2X, nv2Y) Then Return 3
        'Höhenabstand des Vektors 2 --> 3 von der Geraden 1 --> 2
        nv1X = TransformBy(0, 0, nvThisY, -nvThisX, _
                           nvThatX, nvThatY)
        'Höhenabstand des Vektors 3 --> 4 von der Geraden 2 --> 3
        nv1Y = TransformBy(0, 0, nvThatY, -nvThatX, _
                           nv2X, nv2Y)

        ' AndAlso binds tighter than OrElse, so this reads as both turns negative or both turns
        ' positive.
        If (nv1X < -AS_Static.ParallelToleranz) AndAlso (nv1Y < -AS_Static.ParallelToleranz) OrElse _
           (nv1X > AS_Static.ParallelToleranz) AndAlso (nv1Y > AS_Static.ParallelToleranz) Then
            Return 0 'Stetig
        Else
            Return 4
        End If
    End Function
    ''' <summary>
    ''' No return type is declared, so the Boolean comes back as Object; any non-zero value,
    ''' including NaN, gives True.
    ''' </summary>
    Public Shared Function ConvertToBool(ByVal pValue As Double)
        If pValue = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Also returns an Object, holding 1 or 0.
    ''' </summary>
    Public Shared Function ConvertBoolToInt(ByVal pValue As Boolean)
        If pValue Then
            Return 1
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Shortest distance from a point to a segment given by start, unit direction and length.
    ''' Example: start (0,0), direction (1,0), length 10. The point (12,3) projects to 12, past the
    ''' end, and gets the distance to (10,0), about 3.606. The point (4,-3) projects inside and gets
    ''' the perpendicular offset 3.
    ''' </summary>
    Public Shared Function DistancePointToLine(ByVal pStartX As Double, ByVal pStartY As Double, _
                                               ByVal pNvX As Double, ByVal pNvY As Double, ByVal pLaenge As Double, _
                                               ByVal pPX As Double, ByVal pPY As Double) As Double
        DistancePointToLine = 0
        If Math.Abs(pLaenge) > -AS_Static.MatheToleranz Then
            ' vZ2 is the position of the point's foot along the segment. Values below 0 or above
            ' pLaenge mean the nearest point of the segment is an end point.
            Dim vZ2 As Double = TransformBy(pStartX, pStartY, pNvX, pNvY, pPX, pPY)
            If vZ2 < 0 Then
                'Punkt liegt links von Linie.
                DistancePointToLine = Distance(pStartX, pStartY, pPX, pPY)
            ElseIf vZ2 > pLaenge Then
                'Punkt liegt rechts von Linie.
                DistancePointToLine = Distance(pStartX + pLaenge * pNvX, pStartY + pLaenge * pNvY, pPX, pPY)
            Else
                'Punkt liegt senkrecht  von Linie.
                DistancePointToLine = Math.Abs(TransformBy(pStartX, pStartY, -pNvY, pNvX, pPX, pPY))
            End If
        End If
    End Function
    ''' <summary>
    ''' Same distance, additionally returning in pCurrLength the position of the nearest point of
    ''' the segment, clamped to [0, pLaenge].
    ''' </summary>
    Public Shared Function DistancePointToLine(ByVal pStartX As Double, ByVal pStartY As Double, _
                                               ByVal pNvX As Double, ByVal pNvY As Double, ByVal pLaenge As Double, _
                                               ByVal pPX As Double, ByVal pPY As Double, ByRef pCurrLength As Double) As Double
        DistancePointToLine = 0
        pCurrLength = 0
        If Math.Abs(pLaenge) > -AS_Static.MatheToleranz Then
            pCurrLength = TransformBy(pStartX, pStartY, pNvX, pNvY, pPX, pPY)
            If pCurrLength < 0 Then
                'Punkt liegt links von Linie.
                DistancePointToLine = Distance(pStartX, pStartY, pPX, pPY)
                pCurrLength = 0
            ElseIf pCurrLength > pLaenge Then
                'Punkt liegt rechts von Linie.
                DistancePointToLine = Distance(pStartX + pLaenge * pNvX, pStartY + pLaenge * pNvY, pPX, pPY)
                pCurrLength = pLaenge
            Else
                'Punkt liegt senkrecht  von Linie.
                DistancePointToLine = Math.Abs(TransformBy(pStartX, pStartY, -pNvY, pNvX, pPX, pPY))
            End If
        End If
    End Function
    ''' <summary>
    ''' Intersects the line through pPunkt along pVektor with the plane through pEbenePunkt with
    ''' normal pEbeneVektor; KreuzPunkt is written only on success.
    ''' </summary>
    Public Shared Function KreuzungsPunktEbene(ByVal pPunkt As AS_Point3d, ByVal pVektor As AS_Vector3d, _
                                        ByVal pEbenePunkt As AS_Point3d, ByVal pEbeneVektor As AS_Vector3d, _
                                        ByRef KreuzPunkt As AS_Point3d) As Boolean
        Dim P3X As Double = pPunkt.X + pVektor.X
        Dim P3Y As Double = pPunkt.Y + pVektor.Y
        Dim P3Z As Double = pPunkt.Z + pVektor.Z
        ' l1 - l2 equals pVektor dotted with the normal, so a difference near zero means the line
        ' runs parallel to the plane. Otherwise the crossing lies l1 / (l1 - l2) direction vectors
        ' from pPunkt. Example: pPunkt (0,0,5), pVektor (0,0,-1) and the plane through the origin
        ' with normal (0,0,1) give l1 -5, l2 -4, factor 5 and crossing (0,0,0).
        Dim l1 As Double = (pEbenePunkt.X - pPunkt.X) * pEbeneVektor.X + _
                           (pEbenePunkt.Y - pPunkt.Y) * pEbeneVektor.Y + _
                           (pEbenePunkt.Z - pPunkt.Z) * pEbeneVektor.Z
        Dim l2 As Double = (pEbenePunkt.X - P3X) * pEbeneVektor.X + _
                           (pEbenePunkt.Y - P3Y) * pEbeneVektor.Y + _
                           (pEbenePunkt.Z - P3Z) * pEbeneVektor.Z
        If Math.Abs(l1 - l2) < AS_Static.MatheParallelToleranz Then Return False
        KreuzPunkt = New AS_Point3d(pPunkt.X + (P3X - pPunkt.X) * l1 / (l1 - l2), _
                                    pPunkt.Y + (P3Y - pPunkt.Y) * l1 / (l1 - l2), _
                                    pPunkt.Z + (P3Z - pPunkt.Z) * l1 / (l1 - l2))
        Return True
    End Function
    ''' <summary>
    ''' Offset produced by a thickness on a slope given in degrees: pStaerke times the tangent.
    ''' Slopes beyond ±89 degrees, where the tangent grows without bound, give 0. So do a thickness
    ''' below tolerance and a slope near 0. Example: thickness 10 at 45 degrees gives 10.
    ''' </summary>
    Public Shared Function GetNeigunsOffset(ByVal pNeigung As Double, ByVal pStaerke As Double) As Double
        If pNeigung > 89 OrElse _
           pNeigung < -89 OrElse _
           pStaerke < CyviNor.AS_Static.IdentischToleranz Then Return 0
        If Math.Abs(pNeigung) < CyviNor.AS_Static.IdentischToleranz Then Return 0
        Return pStaerke * Mathe.Tan(pNeigung)
    End Function
    ''' <summary>
    ''' For unit vectors the dot product is the cosine of their angle, so they count as
    ''' perpendicular when its magnitude is below AS_Static.ParallelToleranz. For non-unit vectors
    ''' the effective tolerance scales with their lengths.
    ''' </summary>
    Public Shared Function VektorenRechtwinklig(ByVal pVector1 As AS_Vector3d, ByVal pVector2 As AS_Vector3d) As Boolean
        Dim l As Double = Math.Abs(pVector1.X * pVector2.X + pVector1.Y * pVector2.Y + pVector1.Z * pVector2.Z)
        If l < CyviNor.AS_Static.ParallelToleranz Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Unit vector that bisects the angle between two direction vectors; normally this is the
    ''' normalized average of the two.
    ''' </summary>
    Public Shared Sub GetWinkelHalbierendenVector2d(ByVal pVector1X As Double, ByVal pVector1Y As Double, _
                                             ByVal pVector2X As Double, ByVal pVector2Y As Double, _
                                             ByRef pNewVectorX As Double, ByRef pNewVectorY As Double)
        If Distance(0, 0, (pVector1X + pVector2X) / 2, (pVector1Y + pVector2Y) / 2) > 0.1 Then
            VektorLaengs2d(0, 0, (pVector1X + pVector2X) / 2, (pVector1Y + pVector2Y) / 2, pNewVectorX, pNewVectorY)
        Else
            ' When the average is 0.1 or shorter, the vectors point nearly opposite ways and the
            ' average has no reliable direction. Instead the half-difference is normalized and
            ' turned 90 degrees; if even that is too short to normalize, nv1 stays zero and the
            ' result is the zero vector.
            Dim nv1X, nv1Y As Double
            nv1X = 0
            nv1Y = 0
            VektorLaengs2d(0, 0, (pVector1X - pVector2X) / 2, (pVector1Y - pVector2Y) / 2, nv1X, nv1Y)
            ' lenth is the cross product of vector 1 and vector 2, and its sign tells on which
            ' side vector 2 lies and so which way to turn. Example: (1,0) and (-1,0.01) give an
            ' average of length 0.005. The half-difference normalizes to about (1,-0.005), the
            ' cross product 0.01 is positive, and the result is about (0.005,1).
            Dim lenth As Double = TransformBy(0, 0, -pVector1Y, pVector1X, pVector2X, pVector2Y)
            If lenth > 0 Then
                pNewVectorX = -nv1Y
                pNewVectorY = nv1X
            Else
                pNewVectorX = nv1Y
                pNewVectorY = -nv1X
            End If
        End If
    End Sub
    ''' <summary>Prüft ob der Punkt unter der Diagonalen von Links oben nach rechts unten liegt.
    ''' <para>Der Punkt muss im gleichen Vektorraum sein.</para></summary>
    ''' <param name="pLaenge">Laenge des Rechteckes</param>
    ''' <param name="pBreite">Breite des Rechteckes</param>
    ''' <param name="pPoint">Punkt der überprüft wird</param>
    ''' <returns>Return 0 = Unter der Diagonalen
    '''          Return 1 = Über der Diagonalen
    '''          Return 2 = Auf der Diagonalen
    '''          Return 3 = Rechts unterhalb der Diagonalen
    '''          Return -1 = Keine Seite zuordenbar</returns>
    Public Shared Function PunktRechteckSeiteZuornden(ByVal pLaenge As Double, ByVal pBreite As Double, ByVal pPoint As AS_Point2d) As Integer
        ' Splits the rectangle from (0,0) to (pLaenge, pBreite) by its two diagonals. pointH
        ' follows the diagonal from (0,0) to (pLaenge, pBreite), and verschiebung follows the one
        ' from (0, pBreite) to (pLaenge, 0). The triangle along the Y = 0 side gives 1, along Y =
        ' pBreite gives 3, along X = 0 gives 0, and along X = pLaenge gives 2. Example with length
        ' 4 and breadth 2: (2,0.5) gives 1, (2,1.5) gives 3, (0.5,1) gives 0 and (3.5,1) gives 2.
        If Math.Abs(pLaenge) > AS_Static.MatheToleranz Then
            Dim Anstieg As Double = pBreite / pLaenge
            Dim verschiebung As Double = pBreite - (pPoint.X * Anstieg)
            Dim pointH As Double = pPoint.X * Anstieg
            If pPoint.Y < pointH Then
                If pPoint.Y > verschiebung Then
                    Return 2
                Else
                    Return 1
                End If
            Else
                If pPoint.Y > verschiebung Then
                    Return 3
                Else
                    Return 0
                End If
            End If
        Else
            Return -1
        End If
    End Function
    ''' <summary>Prüft ob der Punkt auf der angegebenen Strecke liegt.</summary>
    ''' <param name="P1X">Start der Strecke X</param>
    ''' <param name="P1Y">Start der Strecke Y</param>
    ''' <param name="P2X">Ende der Strecke X</param>
    ''' <param name="P2Y">Ende der Strecke Y</param>
    ''' <param name="PointX">Punkt der überprüft wird X</param>
    ''' <param name="PointY">Punkt der überprüft wird Y</param>
    ''' <returns>True, wenn der Punkt auf der Strecke liegt</returns>
    Public Shared Function PointIsOnLine(ByVal P1X As Double, ByVal P1Y As Double, ByVal P2X As Double, ByVal P2Y As Double, ByVal PointX As Double, ByVal PointY As Double, ByVal pToleranz As Double) As Boolean
        ' Tests a point against a segment with tolerance pToleranz both across and along it. A
        ' segment shorter than AS_Static.MatheToleranz gets the direction (1,0), while l2 keeps
        ' its tiny length, so the point must then lie within roughly pToleranz of P1.
        Dim vX, vY, l1, l2, h As Double
        vX = 0
        vY = 0
        l2 = 0
        If Mathe.VektorLaengs2d(P1X, P1Y, P2X, P2Y, vX, vY, l2) Then
        Else
            vX = 1
            vY = 0
        End If
        ' h is the signed side offset of the point, and l1 below is its position along the segment
        ' measured from P1.
        h = (PointX - P1X) * -vY + (PointY - P1Y) * vX
        If Math.Abs(h) < pToleranz Then
            l1 = (PointX - P1X) * vX + (PointY - P1Y) * vY
            If l1 > -pToleranz Then
                If l1 < l2 + pToleranz Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Maps colour indexes 0 to 15 to RGB bytes. Indexes 1 to 6 are colours at half intensity 127,
    ''' 9 to 15 their versions at full intensity 255, and 7 and 8 two greys; any other index gives
    ''' black.
    ''' </summary>
    Public Shared Sub GetRGB(ByVal pQBColor As Integer, ByRef pRed As Byte, ByRef pGreen As Byte, ByRef pBlue As Byte)
        Select Case pQBColor
            Case 0 'COLOR_BLACK 
                pRed = 0
                pGreen = 0
                pBlue = 0
            Case 1 'COLOR_BLUE 
                pRed = 0
                pGreen = 0
                pBlue = 127
            Case 2 'COLOR_GREEN
                pRed = 0
                pGreen = 127
                pBlue = 0
            Case 3 'COLOR_CYAN 
                pRed = 0
                pGreen = 127
                pBlue = 127
            Case 4 'COLOR_RED
                pRed = 127
                pGreen = 0
                pBlue = 0
            Case 5 'COLOR_MAGENTA 
                pRed = 127
                pGreen = 0
                pBlue = 127
            Case 6 'COLOR_YELLOW 
                pRed = 127
                pGreen = 127
                pBlue = 0
            Case 7 'COLOR_WHITE 
                pRed = 192
                pGreen = 192
                pBlue = 192
            Case 8 'COLOR_GREY 
                pRed = 128
                pGreen = 128
                pBlue = 128
            Case 9 'COLOR_BRIGHT_BLUE 
                pRed = 0
                pGreen = 0
                pBlue = 255
            Case 10 'COLOR_BRIGHT_GREEN 
                pRed = 0
                pGreen = 255
                pBlue = 0
            Case 11 'COLOR_BRIGHT_CYAN 
                pRed = 0
                pGreen = 255
                pBlue = 255
            Case 12 'COLOR_BRIGHT_RED
                pRed = 255
                pGreen = 0
                pBlue = 0
            Case 13 'COLOR_BRIGHT_MAGENTA 
                pRed = 255
                pGreen = 0
                pBlue = 255
            Case 14 'COLOR_BRIGHT_YELLOW 
                pRed = 255
                pGreen = 255
                pBlue = 0
            Case 15 'COLOR_BRIGHT_WHITE 
                pRed = 255
                pGreen = 255
                pBlue = 255
            Case Else
                pRed = 0
                pGreen = 0
                pBlue = 0
        End Select
    End Sub

End Class
