''' <summary>
''' Definiert ein Fähigen im Raum. fähigen werden in positiven rechtssystem definiert
''' </summary>
Public Class AS_CoordinatenSystem
    ''' <summary>
    ''' Zeiger für die X-Richtung
    ''' </summary>
    Private _VektorX As AS_Vector3d
    ''' <summary>
    ''' Zeiger für die Y-Richtung
    ''' </summary>
    Private _VektorY As AS_Vector3d
    ''' <summary>
    ''' Zeiger für die Z-Richtung
    ''' </summary>
    Private _VektorZ As AS_Vector3d
    ''' <summary>
    ''' Ursprungspunkt
    ''' </summary>
    Private _Origin As AS_Point3d
#Region "Properties"
    ''' <summary>
    ''' Zeiger für die X-Richtung
    ''' </summary>
    Public Property VektorX() As AS_Vector3d
        Get
            Return _VektorX
        End Get
        Set(ByVal Value As AS_Vector3d)
            _VektorX = Value
        End Set
    End Property
    ''' <summary>
    ''' Zeiger für die Y-Richtung
    ''' </summary>
    Public Property VektorY() As AS_Vector3d
        Get
            Return _VektorY
        End Get
        Set(ByVal Value As AS_Vector3d)
            _VektorY = Value
        End Set
    End Property
    ''' <summary>
    ''' Zeiger für die Z-Richtung
    ''' </summary>
    Public Property VektorZ() As AS_Vector3d
        Get
            Return _VektorZ
        End Get
        Set(ByVal Value As AS_Vector3d)
            _VektorZ = Value
        End Set
    End Property
    ''' <summary>
    ''' Ursprungspunkt
    ''' </summary>
    Public Property Origin() As AS_Point3d
        Get
            Return _Origin
        End Get
        Set(ByVal Value As AS_Point3d)
            ' The given point is stored by reference, unlike in the constructors, which build new
            ' instances. Later changes to that point therefore move this origin.
            _Origin = Value
        End Set
    End Property
#End Region
#Region "Konstruktor"
    ''' <summary>
    ''' Kreiert ein Default Koordinatensystem, welches eine Einheitsmatrix und einen Ursprung mit {0.0,0.0,0.0} beinhaltet
    ''' </summary>
    Public Sub New()
        ' Sets the world axes and origin. The constructors that take two points or an angle vector
        ' start from these same values and keep them when their computation fails.
        _VektorX = New AS_Vector3d(1.0, 0.0, 0.0)
        _VektorY = New AS_Vector3d(0.0, 1.0, 0.0)
        _VektorZ = New AS_Vector3d(0.0, 0.0, 1.0)
        _Origin = New AS_Point3d(0.0, 0.0, 0.0)
    End Sub
    ''' <summary>
    ''' Kreiert ein kartesisches Koordinatensystem anhand der aus dem Controler übertragenen Werte
    ''' </summary>
    ''' <param name="pKoordinaten">Koordinaten werte aus dem Controler</param>
    Public Sub New(ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem)
        ' X and Y come from the export record. Its Z fields are not read; Z is recomputed from X
        ' and Y below.
        _VektorX = New AS_Vector3d(pKoordinaten.VektorX_X, pKoordinaten.VektorX_Y, pKoordinaten.VektorX_Z)
        _VektorY = New AS_Vector3d(pKoordinaten.VektorY_X, pKoordinaten.VektorY_Y, pKoordinaten.VektorY_Z)
        Dim pVektorZX As Double = 0
        Dim pVektorZY As Double = 0
        Dim pVektorZZ As Double = 0
        ' GetNormalVektor counts as successful only when it returns 0. On any other result, Z
        ' falls back to world (0, 0, 1) while X and Y keep their given values.
        If Mathe.GetNormalVektor(_VektorX.X, _VektorX.Y, _VektorX.Z, _VektorY.X, _VektorY.Y, _VektorY.Z, _
                                 0, 0, 0, _
                                 pVektorZX, pVektorZY, pVektorZZ, _
                                 AS_Static.IdentischToleranz) = 0 Then
            _VektorZ = New AS_Vector3d(pVektorZX, pVektorZY, pVektorZZ)
        Else
            _VektorZ = New AS_Vector3d(0.0, 0.0, 1.0)
        End If

        _Origin = New AS_Point3d(pKoordinaten.Origin_X, pKoordinaten.Origin_Y, pKoordinaten.Origin_Z)
    End Sub
    ''' <summary>
    ''' Kreiert ein kartesisches Koordinatensystem anhand der, aus die x, y, z Vektoren und punkten
    ''' </summary>
    ''' <param name="pVektorX">X-Vektor</param>
    ''' <param name="pVektorY">Y-Vektor</param>
    ''' <param name="pVektorZ">Z-Vektor</param>
    ''' <param name="pOrigin">Ursprungspunkt</param>
    Public Sub New(ByVal pVektorX As AS_Vector3d, ByVal pVektorY As AS_Vector3d, ByVal pVektorZ As AS_Vector3d, ByVal pOrigin As AS_Point3d)
        ' Every component is copied into new objects, so this system shares no instance with the
        ' caller. The given Z is taken as it is, with no orthogonality check.
        _VektorX = New AS_Vector3d(pVektorX.X, pVektorX.Y, pVektorX.Z)
        _VektorY = New AS_Vector3d(pVektorY.X, pVektorY.Y, pVektorY.Z)
        _VektorZ = New AS_Vector3d(pVektorZ.X, pVektorZ.Y, pVektorZ.Z)
        _Origin = New AS_Point3d(pOrigin.X, pOrigin.Y, pOrigin.Z)
    End Sub
    ''' <summary>
    ''' Kreiert ein kartesisches Koordinatensystem anhand der übergebenen beiden punkten und einer neigung.
    ''' </summary>
    ''' <param name="pP1">Punkt 1</param>
    ''' <param name="pP2">Punkt 2</param>
    ''' <param name="pNeigung">Neigung</param>
    Public Sub New(ByVal pP1 As AS_Point2d, ByVal pP2 As AS_Point2d, ByVal pNeigung As Double)
        ' Builds a system whose X axis runs along the plan direction computed from pP1 and pP2 and
        ' whose Z axis is tilted by pNeigung. The origin is pP1 at height 0. If either helper call
        ' fails, the world system set just below remains.
        _VektorX = New AS_Vector3d(1.0, 0.0, 0.0)
        _VektorY = New AS_Vector3d(0.0, 1.0, 0.0)
        _VektorZ = New AS_Vector3d(0.0, 0.0, 1.0)
        _Origin = New AS_Point3d(0.0, 0.0, 0.0)
        Dim pNvX As Double
        Dim pNvY As Double
        Dim pVektorZZ As Double = 0
        Dim pVektorZY As Double = 0
        Dim pVektorZX As Double = 0
        pNvX = 0
        pNvY = 0
        If Mathe.VektorLaengs2d(pP1.X, pP1.Y, pP2.X, pP2.Y, _
                          pNvX, pNvY) Then
            Dim pXVektor = New AS_Vector3d(1, 0, 0)
            Dim pYVektor = New AS_Vector3d(0, 1, 0)
            Dim pZVektor = New AS_Vector3d(0, 0, 1)
            Dim zCos As Double = Mathe.Cos(pNeigung)
            Dim zSin As Double = Mathe.Sin(pNeigung)

            ' This vector lies across the plan direction, scaled by the cosine of the tilt, with
            ' minus the sine of the tilt as its height. For direction (1, 0), tilt 90 gives (0, 0,
            ' -1) and tilt 0 gives (0, 1, 0).
            Dim xz As Double = zCos * -pNvY
            Dim xy As Double = zCos * pNvX
            Dim xx As Double = -zSin

            pXVektor = New AS_Vector3d(xz, xy, xx)
            pYVektor = New AS_Vector3d(pNvX, pNvY, 0.0)
            ' The roles are assigned only when this call returns 0. The plan direction becomes X,
            ' the computed normal becomes Y, and the negated tilted vector becomes Z. For
            ' direction (1, 0) this gives Z = (0, 0, 1) at tilt 90 and Z = (0, -1, 0) at tilt 0.
            If Mathe.GetNormalVektor(pXVektor.X, pXVektor.Y, pXVektor.Z, _
                  0, 0, 0, _
                  pYVektor.X, pYVektor.Y, pYVektor.Z, _
                  pVektorZX, pVektorZY, pVektorZZ, _
                  AS_Static.IdentischToleranz) = 0 Then
                pZVektor = New AS_Vector3d(pVektorZX, pVektorZY, pVektorZZ)
                _Origin = New AS_Point3d(pP1.X, pP1.Y, 0.0)
                _VektorX = New AS_Vector3d(pYVektor.X, pYVektor.Y, pYVektor.Z)
                _VektorY = New AS_Vector3d(pZVektor.X, pZVektor.Y, pZVektor.Z)
                _VektorZ = New AS_Vector3d(-pXVektor.X, -pXVektor.Y, -pXVektor.Z)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Kreiert ein kartesisches Koordinatensystem anhand der übergebenen Daten
    ''' </summary>
    ''' <param name="pOrigin">Origin</param>
    ''' <param name="pVektorX">VektorX</param>
    ''' <param name="pVektorY">VektorY</param>
    Public Sub New(ByVal pOrigin As AS_Point3d, ByVal pVektorX As AS_Vector3d, ByVal pVektorY As AS_Vector3d)
        ' Works like the record constructor but takes objects. X and Y are copied, and Z is
        ' derived from them, falling back to world Z when GetNormalVektor does not return 0.
        _VektorX = New AS_Vector3d(pVektorX.X, pVektorX.Y, pVektorX.Z)
        _VektorY = New AS_Vector3d(pVektorY.X, pVektorY.Y, pVektorY.Z)
        Dim pVektorZX As Double = 0
        Dim pVektorZY As Double = 0
        Dim pVektorZZ As Double = 0
        If Mathe.GetNormalVektor(pVektorX.X, pVektorX.Y, pVektorX.Z, _
                                 pVektorY.X, pVektorY.Y, pVektorY.Z, _
                                 0, 0, 0, _
                                 pVektorZX, pVektorZY, pVektorZZ, _
                                 AS_Static.IdentischToleranz) = 0 Then
            _VektorZ = New AS_Vector3d(pVektorZX, pVektorZY, pVektorZZ)
        Else
            _VektorZ = New AS_Vector3d(0.0, 0.0, 1.0)
        End If
        _Origin = New AS_Point3d(pOrigin.X, pOrigin.Y, pOrigin.Z)
    End Sub
    ''' <summary>
    ''' Kreiert ein kartesisches Koordinatensystem anhand der übergebenen Daten
    ''' </summary>
    ''' <param name="pAngleVektor">Vektor im 2-Dimensionalen Raum</param>
    ''' <param name="pNeigung">Neigung im Bezug zum WCS</param>
    Public Sub New(ByVal pAngleVektor As AS_Vector2d, ByVal pNeigung As Double)
        ' Builds only the axes; the origin always stays at the world origin. pAngleVektor becomes
        ' X without normalization, so a unit vector is needed to get a unit X axis.
        _VektorX = New AS_Vector3d(1.0, 0.0, 0.0)
        _VektorY = New AS_Vector3d(0.0, 1.0, 0.0)
        _VektorZ = New AS_Vector3d(0.0, 0.0, 1.0)
        _Origin = New AS_Point3d(0.0, 0.0, 0.0)
        ' Tilt 90 with direction (1, 0) keeps the world axes without calling the helpers. The
        ' formulas below would also give X = (1, 0, 0) and Z = (0, 0, 1) for that case.
        If Math.Abs(pNeigung - 90) < AS_Static.MatheToleranz _
                        AndAlso Math.Abs(pAngleVektor.Y) < AS_Static.MatheToleranz _
                        AndAlso Math.Abs(pAngleVektor.X - 1) < AS_Static.MatheToleranz Then
            'funktion an dieser stelle einen default ks
            'dies geschieht unter der Voraussetzung, dass das ks normal in bezug zum WCS liegt
            'deswegen wird der Vektor einfach nur auf die Matrix multipliziert und bei der Grundhöhe(Z-Wert) deponiert
        Else

            Dim pNvZX As Double = 0
            Dim pNvZY As Double = 0
            Dim pNvZZ As Double = 0
            Dim pVekX = New AS_Vector3d(1, 0, 0)
            Dim pVekY = New AS_Vector3d(0, 1, 0)
            Dim pVekZ = New AS_Vector3d(0, 0, 1)

            Dim zCos As Double = Mathe.Cos(pNeigung)
            Dim zSin As Double = Mathe.Sin(pNeigung)

            ' Uses the same tilted-vector formula as the two-point constructor, with pAngleVektor
            ' in place of the computed plan direction.
            Dim xM14 As Double = zCos * -pAngleVektor.Y
            Dim xM9 As Double = zCos * pAngleVektor.X
            Dim xM4 As Double = -zSin

            pVekX = New AS_Vector3d(xM14, xM9, xM4)
            pVekY = New AS_Vector3d(pAngleVektor.X, pAngleVektor.Y, 0.0)
            If Mathe.GetNormalVektor(pVekX.X, pVekX.Y, pVekX.Z, _
                  0, 0, 0, _
                  pVekY.X, pVekY.Y, pVekY.Z, _
                  pNvZX, pNvZY, pNvZZ, _
                  AS_Static.IdentischToleranz) = 0 Then
                pVekZ = New AS_Vector3d(pNvZX, pNvZY, pNvZZ)
                _Origin = New AS_Point3d(0, 0, 0)
                _VektorX = New AS_Vector3d(pVekY.X, pVekY.Y, pVekY.Z)
                _VektorY = New AS_Vector3d(pVekZ.X, pVekZ.Y, pVekZ.Z)
                _VektorZ = New AS_Vector3d(-pVekX.X, -pVekX.Y, -pVekX.Z)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Kreiert ein kartesisches Koordinatensystem anhand der übergebenen beiden Punkte.
    ''' </summary>
    ''' <param name="pP1">Punkt 1</param>
    ''' <param name="pP2">Punkt 2</param>
    ''' <param name="pToleranz">Toleranzwert</param>
    Public Sub New(ByVal pP1 As AS_Point3d, ByVal pP2 As AS_Point3d, ByVal pToleranz As Double)
        ' Z is the negated direction returned for pP1 and pP2, the origin is pP2, and X and Y come
        ' from two normal-vector calls. If the direction cannot be computed within pToleranz, or
        ' either call does not return 0, the world system remains.
        _VektorX = New AS_Vector3d(1.0, 0.0, 0.0)
        _VektorY = New AS_Vector3d(0.0, 1.0, 0.0)
        _VektorZ = New AS_Vector3d(0.0, 0.0, 1.0)
        _Origin = New AS_Point3d(0.0, 0.0, 0.0)
        Dim pNvX As Double = 0
        Dim pNvY As Double = 0
        Dim pNvZ As Double = 0
        Dim pVX As Double
        Dim pVY As Double
        Dim pVZ As Double
        Dim pHilfsNX As Double
        Dim pHilfsNY As Double
        Dim pHilfsNZ As Double


        If Mathe.VektorLaengs3d(pP1, pP2, _
                         pNvX, pNvY, pNvZ, _
                         pToleranz) Then
            pVX = 1.0
            pVY = 0.0
            pVZ = 0.0
            pHilfsNX = 1.0
            pHilfsNY = 0.0
            pHilfsNZ = 0.0

            ' The auxiliary vector must not be parallel to the direction, or its cross product
            ' with the direction would vanish. A near-vertical direction, with a plan length below
            ' pToleranz, uses world Y, signed by whether the direction points down or up. Any
            ' other direction uses world Z.
            If Mathe.Distance(0, 0, pNvX, pNvY) < pToleranz Then
                'wenn die punkte senkrecht zum wcs liegen
                If pNvZ < 0 Then
                    'Punkte liegen Z-
                    pVX = 0
                    pVY = 1
                    pVZ = 0
                Else
                    'Punkte liegen Z+
                    pVX = 0
                    pVY = -1
                    pVZ = 0
                End If
            Else
                pVX = 0
                pVY = 0
                pVZ = 1
            End If
            'Erstes Kreuzprodukt berechnen
            If Mathe.GetNormalVektor(pVX, pVY, pVZ, _
                                   0, 0, 0, _
                                   pNvX, pNvY, pNvZ, _
                                   pHilfsNX, pHilfsNY, pHilfsNZ, _
                                   pToleranz) = 0 _
                    AndAlso Mathe.GetNormalVektor(pNvX, pNvY, pNvZ, _
                                                 0, 0, 0, _
                                                 pHilfsNX, pHilfsNY, pHilfsNZ, _
                                                 pVX, pVY, pVZ, _
                                                 pToleranz) = 0 Then

                _Origin = New AS_Point3d(pP2.X, pP2.Y, pP2.Z)

                _VektorX = New AS_Vector3d(pHilfsNX, pHilfsNY, pHilfsNZ)
                _VektorY = New AS_Vector3d(pVX, pVY, pVZ)
                _VektorZ = New AS_Vector3d(-pNvX, -pNvY, -pNvZ)
            End If
        End If
    End Sub
#End Region
#Region "Private Functions"
#End Region
#Region "PublicFunctions"

    ''' <summary>
    ''' Transformiert ein übergebendes Koordinatensystem in das aktuelle system
    ''' </summary>
    ''' <param name="pCoordinatenSystem">Das übergebende Koordinatensystem</param>
    Public Function TransformTo(ByVal pCoordinatenSystem As AS_CoordinatenSystem) As AS_CoordinatenSystem
        ' Maps a system given in this system's local coordinates into this system's parent frame.
        ' The new origin is this origin plus the local coordinates times this system's axes. For
        ' example, origin (10, 0, 0) with world axes turns a local origin (1, 2, 3) into (11, 2,
        ' 3).
        Dim pOrigin As New AS_Point3d(_Origin.X + (pCoordinatenSystem.Origin.X * _VektorX.X) + (pCoordinatenSystem.Origin.Y * _VektorY.X) + (pCoordinatenSystem.Origin.Z * _VektorZ.X), _
                                        _Origin.Y + (pCoordinatenSystem.Origin.X * _VektorX.Y) + (pCoordinatenSystem.Origin.Y * _VektorY.Y) + (pCoordinatenSystem.Origin.Z * _VektorZ.Y), _
                                        _Origin.Z + (pCoordinatenSystem.Origin.X * _VektorX.Z) + (pCoordinatenSystem.Origin.Y * _VektorY.Z) + (pCoordinatenSystem.Origin.Z * _VektorZ.Z))
        ' Axes are direction vectors, so they are only rotated through this system's axes and get
        ' no origin offset.
        Dim pVektorX As New AS_Vector3d((pCoordinatenSystem.VektorX.X * _VektorX.X) + (pCoordinatenSystem.VektorX.Y * _VektorY.X) + (pCoordinatenSystem.VektorX.Z * _VektorZ.X), _
                                (pCoordinatenSystem.VektorX.X * _VektorX.Y) + (pCoordinatenSystem.VektorX.Y * _VektorY.Y) + (pCoordinatenSystem.VektorX.Z * _VektorZ.Y), _
                                (pCoordinatenSystem.VektorX.X * _VektorX.Z) + (pCoordinatenSystem.VektorX.Y * _VektorY.Z) + (pCoordinatenSystem.VektorX.Z * _VektorZ.Z))

        Dim pVektorY As New AS_Vector3d((pCoordinatenSystem.VektorY.X * _VektorX.X) + (pCoordinatenSystem.VektorY.Y * _VektorY.X) + (pCoordinatenSystem.VektorY.Z * _VektorZ.X), _
                                (pCoordinatenSystem.VektorY.X * _VektorX.Y) + (pCoordinatenSystem.VektorY.Y * _VektorY.Y) + (pCoordinatenSystem.VektorY.Z * _VektorZ.Y), _
                                (pCoordinatenSystem.VektorY.X * _VektorX.Z) + (pCoordinatenSystem.VektorY.Y * _VektorY.Z) + (pCoordinatenSystem.VektorY.Z * _VektorZ.Z))

        Dim pVektorZ As New AS_Vector3d((pCoordinatenSystem.VektorZ.X * _VektorX.X) + (pCoordinatenSystem.VektorZ.Y * _VektorY.X) + (pCoordinatenSystem.VektorZ.Z * _VektorZ.X), _
                                        (pCoordinatenSystem.VektorZ.X * _VektorX.Y) + (pCoordinatenSystem.VektorZ.Y * _VektorY.Y) + (pCoordinatenSystem.VektorZ.Z * _VektorZ.Y), _
                                        (pCoordinatenSystem.VektorZ.X * _VektorX.Z) + (pCoordinatenSystem.VektorZ.Y * _VektorY.Z) + (pCoordinatenSystem.VektorZ.Z * _VektorZ.Z))
        ' Returns a new system; neither input is changed.
        Return New AS_CoordinatenSystem(pVektorX, pVektorY, pVektorZ, pOrigin)
    End Function
    Public Sub TransformTo(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double, ByRef pResX As Double, ByRef pResY As Double, ByRef pResZ As Double)
        ' Applies the same mapping to a single point. With origin (0, 0, 0), X = (0, 1, 0), Y =
        ' (-1, 0, 0) and Z = (0, 0, 1), the point (1, 0, 0) becomes (0, 1, 0).
        pResX = _Origin.X + (pX * _VektorX.X) + (pY * _VektorY.X) + (pZ * _VektorZ.X)
        pResY = _Origin.Y + (pX * _VektorX.Y) + (pY * _VektorY.Y) + (pZ * _VektorZ.Y)
        pResZ = _Origin.Z + (pX * _VektorX.Z) + (pY * _VektorY.Z) + (pZ * _VektorZ.Z)

    End Sub

    Public Function GetKoordinaten() As AS_Panel.AS_ExportKoordinatenSystem
        ' The values are narrowed to Single, which keeps about seven significant digits, so
        ' reading the record back does not give the exact doubles. The Z axis written here is also
        ' ignored by the record constructor, which recomputes it.
        Return New AS_Panel.AS_ExportKoordinatenSystem With {.Origin_X = CSng(_Origin.X), _
                        .Origin_Y = CSng(_Origin.Y), _
                        .Origin_Z = CSng(_Origin.Z), _
                        .VektorX_X = CSng(_VektorX.X), _
                        .VektorX_Y = CSng(_VektorX.Y), _
                        .VektorX_Z = CSng(_VektorX.Z), _
                        .VektorY_X = CSng(_VektorY.X), _
                        .VektorY_Y = CSng(_VektorY.Y), _
                        .VektorY_Z = CSng(_VektorY.Z), _
                        .VektorZ_X = CSng(_VektorZ.X), _
                        .VektorZ_Y = CSng(_VektorZ.Y), _
                        .VektorZ_Z = CSng(_VektorZ.Z)}
    End Function

    Public Sub GetAxisAngles(ByRef pGrundWinkel As Double, ByRef pNeigWinkel As Double)
        ' Both outputs are reset first, so every branch yields defined values.
        pGrundWinkel = 0
        pNeigWinkel = 0
        ' The plan length of the Z axis decides the case: below IdentischToleranz, Z is treated as
        ' vertical.
        Dim selbeEbene As Double = Mathe.Distance(0, 0, _VektorZ.X, _VektorZ.Y)
        If selbeEbene < AS_Static.IdentischToleranz Then
            ' When Z is vertical, the tilt is ±90. The plan angle then comes from the X axis,
            ' negated when Z points down, because Z itself has no plan direction.
            If _VektorZ.Z < 0 Then
                pNeigWinkel = -90
                pGrundWinkel = Mathe.GetAngle(0, 0, -_VektorX.X, -_VektorX.Y)
            Else
                pNeigWinkel = 90
                pGrundWinkel = Mathe.GetAngle(0, 0, _VektorX.X, _VektorX.Y)
            End If
        Else
            ' Otherwise the tilt is the angle of Z above or below the plan, taken from its plan
            ' length and its height. The plan angle is the angle of Z's own plan projection; for
            ' example, Z = (1, 0, 0) gives plan length 1 and height 0.
            pNeigWinkel = Mathe.GetAngle(0, 0, selbeEbene, _VektorZ.Z)
            pGrundWinkel = Mathe.GetAngle(0, 0, _VektorZ.X, _VektorZ.Y)
        End If

    End Sub

#End Region
#Region "Operators"

#End Region


End Class
