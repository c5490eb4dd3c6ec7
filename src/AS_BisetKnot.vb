''' <summary>
''' Holds one knot: its own 2D position, a preceding and a following 2D point, six nv components, a
''' knot type, a radius type with radius, a Neigung value and several flags. Most members are plain
''' get/set properties with no checks, so callers must keep the values consistent. The constructors
''' differ in how they seed the neighbour points. Islinear groups three of the seven knot types, and
''' IsIdentisch compares the position with a vertex under a shared tolerance. Two Clone overloads
''' copy the knot, and one of them re-projects all three points from an import coordinate system
''' onto the plane of the current one.
''' </summary>
Public Class AS_BisetKnot
    ''' <summary>
    ''' The knot position and its previous and next points share one 2D frame, which is why Clone
    ''' with coordinate systems converts all three the same way.
    ''' </summary>
    Dim _X As Double
    Dim _Y As Double
    Dim _X_Prev As Double
    Dim _Y_Prev As Double
    Dim _X_Next As Double
    Dim _Y_Next As Double

    ''' <summary>
    ''' These six values are only stored and returned here; nothing in this class computes them, and
    ''' neither Clone overload copies them.
    ''' </summary>
    Dim _nvX As Double
    Dim _nvY As Double
    Dim _nvX_Next As Double
    Dim _nvY_Next As Double
    Dim _nvX_Prev As Double
    Dim _nvY_Prev As Double

    ''' <summary>
    ''' Plain storage that neither Clone copies; a cloned knot starts with both at 0.
    ''' </summary>
    Dim _Laenge As Double
    Dim _CurrentLaenge As Double
    Dim _Kenn As Integer
    Dim _Color As Integer
    Dim _IsEcke As Boolean
    ''' <summary>
    ''' Only the parameterless Clone carries this flag over; the coordinate-system Clone leaves it
    ''' False.
    ''' </summary>
    Dim _IsMarkiert As Boolean = False
    ''' <summary>
    ''' Reachable only through its property, and not copied by either Clone.
    ''' </summary>
    Dim _SetVektoren As Boolean = False
    Dim _Type As AS_BisetKnotType
    Dim _Radius As Double
    Dim _Neigung As Double
    Dim _RadiusType As AS_BisetKnotRadiusType

    ''' <summary>
    ''' Defaults to False and is not copied by either Clone.
    ''' </summary>
    Dim _IsGeradeLinie As Boolean
    Public Property IsGeradeLinie() As Boolean
        Get
            Return _IsGeradeLinie
        End Get
        Set(ByVal value As Boolean)
            _IsGeradeLinie = value
        End Set
    End Property

    ''' <summary>
    ''' Uses Or, so all three comparisons are evaluated. For example, Linear_Prev (5) gives True and
    ''' Knick_Both (3) gives False.
    ''' </summary>
    Public ReadOnly Property Islinear() As Boolean
        Get
            If (_Type = AS_BisetKnotType.Linear Or _Type = AS_BisetKnotType.Linear_Next Or _Type = AS_BisetKnotType.Linear_Prev) Then Return True Else Return False
        End Get
    End Property

    Public Property RadiusType() As AS_BisetKnotRadiusType
        Get
            Return _RadiusType
        End Get
        Set(ByVal value As AS_BisetKnotRadiusType)
            _RadiusType = value
        End Set
    End Property
    Public Property SetVektoren() As Boolean
        Get
            Return _SetVektoren
        End Get
        Set(ByVal value As Boolean)
            _SetVektoren = value
        End Set
    End Property

    ''' <summary>
    ''' Explicit values fix the stored integers, so the default 0 of a new knot is Point.
    ''' </summary>
    Public Enum AS_BisetKnotRadiusType
        Point = 0
        Radius = 1
        Eckbrechen = 2
    End Enum

    ''' <summary>
    ''' Values 0 to 3 are the Knick variants and 4 to 6 the Linear variants; Islinear tests only the
    ''' last three.
    ''' </summary>
    Public Enum AS_BisetKnotType
        Knick_Point = 0
        Knick_Prev = 1
        Knick_Next = 2
        Knick_Both = 3
        Linear = 4
        Linear_Prev = 5
        Linear_Next = 6
    End Enum

    Public Property IsMarkiert() As Boolean
        Get
            Return _IsMarkiert
        End Get
        Set(ByVal value As Boolean)
            _IsMarkiert = value
        End Set
    End Property

    Public Property Radius() As Double
        Get
            Return _Radius
        End Get

        Set(ByVal value As Double)
            _Radius = value
        End Set
    End Property

    Public Property Neigung() As Double
        Get
            Return _Neigung
        End Get

        Set(ByVal value As Double)
            _Neigung = value
        End Set
    End Property


    Public Property X() As Double
        Get
            Return _X
        End Get

        Set(ByVal value As Double)
            _X = value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return _Y
        End Get

        Set(ByVal value As Double)
            _Y = value
        End Set
    End Property

    Public Property X_Next() As Double
        Get
            Return _X_Next
        End Get

        Set(ByVal value As Double)
            _X_Next = value
        End Set
    End Property

    Public Property Y_Next() As Double
        Get
            Return _Y_Next
        End Get

        Set(ByVal value As Double)
            _Y_Next = value
        End Set
    End Property
    Public Property X_Prev() As Double
        Get
            Return _X_Prev
        End Get

        Set(ByVal value As Double)
            _X_Prev = value
        End Set
    End Property

    Public Property Y_Prev() As Double
        Get
            Return _Y_Prev
        End Get

        Set(ByVal value As Double)
            _Y_Prev = value
        End Set
    End Property
    Public Property nvX() As Double
        Get
            Return _nvX
        End Get

        Set(ByVal value As Double)
            _nvX = value
        End Set
    End Property

    Public Property nvY() As Double
        Get
            Return _nvY
        End Get

        Set(ByVal value As Double)
            _nvY = value
        End Set
    End Property

    Public Property nvX_Next() As Double
        Get
            Return _nvX_Next
        End Get

        Set(ByVal value As Double)
            _nvX_Next = value
        End Set
    End Property

    Public Property nvY_Next() As Double
        Get
            Return _nvY_Next
        End Get

        Set(ByVal value As Double)
            _nvY_Next = value
        End Set
    End Property
    Public Property nvX_Prev() As Double
        Get
            Return _nvX_Prev
        End Get

        Set(ByVal value As Double)
            _nvX_Prev = value
        End Set
    End Property

    Public Property nvY_Prev() As Double
        Get
            Return _nvY_Prev
        End Get

        Set(ByVal value As Double)
            _nvY_Prev = value
        End Set
    End Property
    Public Property Laenge() As Double
        Get
            Return _Laenge
        End Get

        Set(ByVal value As Double)
            _Laenge = value
        End Set
    End Property
    Public Property CurrentLaenge() As Double
        Get
            Return _CurrentLaenge
        End Get

        Set(ByVal value As Double)
            _CurrentLaenge = value
        End Set
    End Property
    Public Property Kenn() As Integer
        Get
            Return _Kenn
        End Get

        Set(ByVal value As Integer)
            _Kenn = value
        End Set
    End Property
    Public Property Color() As Integer
        Get
            Return _Color
        End Get
        Set(ByVal value As Integer)
            _Color = value
        End Set
    End Property
    Public Property IsEcke() As Boolean
        Get
            Return _IsEcke
        End Get
        Set(ByVal value As Boolean)
            _IsEcke = value
        End Set
    End Property

    Public Property Type() As AS_BisetKnotType
        Get
            Return _Type
        End Get
        Set(ByVal value As AS_BisetKnotType)
            _Type = value
        End Set
    End Property
    ''' <summary>
    ''' Every field keeps its default: coordinates 0, Type Knick_Point (0) and RadiusType Point (0).
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Sets only the position. The previous and next points stay at (0,0) rather than at the knot.
    ''' </summary>
    Public Sub New(ByVal X As Double, ByVal Y As Double)

        _X = X
        _Y = Y
    End Sub
    ''' <summary>
    ''' Seeds the previous and next points with the knot position itself, so the neighbour offsets
    ''' are zero until set. IsEcke stays False.
    ''' </summary>
    Public Sub New(ByVal pX As Double, ByVal pY As Double, ByVal pKenn As Integer, ByVal pColor As Integer, ByVal pType As AS_BisetKnotType)
        _X = pX
        _Y = pY
        _X_Prev = pX
        _Y_Prev = pY
        _X_Next = pX
        _Y_Next = pY
        _Kenn = pKenn
        _Color = pColor
        _Type = pType
    End Sub

    ''' <summary>
    ''' Radius, Neigung and RadiusType keep their defaults here and must be set through their
    ''' properties.
    ''' </summary>
    Public Sub New(ByVal pX As Double, ByVal pY As Double, ByVal pX_Prev As Double, ByVal pY_Prev As Double, ByVal pX_Next As Double, ByVal pY_Next As Double, ByVal pKenn As Integer, ByVal pColor As Integer, ByVal pIsEcke As Boolean, ByVal pType As AS_BisetKnotType)
        _X = pX
        _Y = pY
        _X_Prev = pX_Prev
        _Y_Prev = pY_Prev
        _X_Next = pX_Next
        _Y_Next = pY_Next
        _Kenn = pKenn
        _Color = pColor
        _IsEcke = pIsEcke
        _Type = pType
    End Sub
    ''' <summary>
    ''' Returns a boxed Boolean typed as Object. The result is True only when the distance is
    ''' strictly below AS_Static.IdentischToleranz, so a distance equal to the tolerance gives
    ''' False. pThatVertex is read directly, so it must not be Nothing.
    ''' </summary>
    Public Function IsIdentisch(ByVal pThatVertex As AS_Vertex2d) As Object
        If Mathe.Distance(_X, _Y, pThatVertex.X, pThatVertex.Y) < AS_Static.IdentischToleranz Then Return True Else Return False

    End Function

    ''' <summary>
    ''' Each of the three points is lifted into 3D with the import system and cast along that
    ''' system's Z axis onto the plane of the current system. The hit point is then expressed in the
    ''' current X/Y axes. Kenn, Color and Type come through the constructor, and IsEcke, Neigung,
    ''' RadiusType and Radius are copied at the end.
    ''' </summary>
    Public Function Clone(ByVal pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pCurrKoordinaten As AS_CoordinatenSystem) As AS_BisetKnot
        ' The constructor already puts the raw position into X/Y and into both neighbours; each is
        ' overwritten below with a converted or a fallback value.
        Dim NeuerKnoten As New AS_BisetKnot(_X, _Y, _Kenn, _Color, _Type)
        Dim nvX As Double = 0
        Dim nvY As Double = 0
        Dim _Kreuz As Boolean = False

        Dim ImportVektorIn As AS_Vector3d
        Dim ImportVektorInPt As AS_Point3d
        Dim NeuesSystemVektor As AS_Vector3d
        Dim NeuesSystemPunkt As AS_Point3d
        Dim Kreuzpunkt As AS_Point3d
        ' The import Z axis serves as the projection direction, and the current origin with its Z
        ' axis defines the target plane. One Kreuzpunkt instance is reused for all three points.
        ImportVektorIn = New AS_Vector3d(pImportKoordinaten.VektorZ_X, pImportKoordinaten.VektorZ_Y, pImportKoordinaten.VektorZ_Z)
        NeuesSystemVektor = New AS_Vector3d(pCurrKoordinaten.VektorZ.X, pCurrKoordinaten.VektorZ.Y, pCurrKoordinaten.VektorZ.Z)
        NeuesSystemPunkt = New AS_Point3d(pCurrKoordinaten.Origin.X, pCurrKoordinaten.Origin.Y, pCurrKoordinaten.Origin.Z)
        Kreuzpunkt = New AS_Point3d(0, 0, 0)

        'Import Punkt in 3d Koordinaten
        ImportVektorInPt = New AS_Point3d(pImportKoordinaten.Origin_X + _X * pImportKoordinaten.VektorX_X + _Y * pImportKoordinaten.VektorY_X, pImportKoordinaten.Origin_Y + _X * pImportKoordinaten.VektorX_Y + _Y * pImportKoordinaten.VektorY_Y, pImportKoordinaten.Origin_Z + _X * pImportKoordinaten.VektorX_Z + _Y * pImportKoordinaten.VektorY_Z)
        ' The point above is origin + x*VektorX + y*VektorY of the import system. For example,
        ' origin (1,0,0), VektorX (0,1,0) and VektorY (0,0,1) map (2,3) to (1,2,3). Kreuzpunkt is
        ' read only when the intersection call reports True.
        _Kreuz = Mathe.KreuzungsPunktEbene(ImportVektorInPt, ImportVektorIn, NeuesSystemPunkt, NeuesSystemVektor, Kreuzpunkt)
        If _Kreuz = True Then
            ' Local coordinates are dot products of the offset from the current origin with each
            ' axis, which inverts the mapping only for unit, perpendicular axes. For example, hit
            ' (1,2,3), origin (1,0,0) and VektorX (0,1,0) give X = 2, and VektorY (0,0,1) gives Y
            ' = 3.
            NeuerKnoten.X = (Kreuzpunkt.X - pCurrKoordinaten.Origin.X) * pCurrKoordinaten.VektorX.X + (Kreuzpunkt.Y - pCurrKoordinaten.Origin.Y) * pCurrKoordinaten.VektorX.Y + (Kreuzpunkt.Z - pCurrKoordinaten.Origin.Z) * pCurrKoordinaten.VektorX.Z
            NeuerKnoten.Y = (Kreuzpunkt.X - pCurrKoordinaten.Origin.X) * pCurrKoordinaten.VektorY.X + (Kreuzpunkt.Y - pCurrKoordinaten.Origin.Y) * pCurrKoordinaten.VektorY.Y + (Kreuzpunkt.Z - pCurrKoordinaten.Origin.Z) * pCurrKoordinaten.VektorY.Z
        Else
            ' With no intersection, the coordinates are kept unconverted in the import frame.
            NeuerKnoten.X = _X
            NeuerKnoten.Y = _Y
        End If
        'Import Punkt in 3d Koordinaten
        ImportVektorInPt = New AS_Point3d(pImportKoordinaten.Origin_X + _X_Prev * pImportKoordinaten.VektorX_X + _Y_Prev * pImportKoordinaten.VektorY_X, pImportKoordinaten.Origin_Y + _X_Prev * pImportKoordinaten.VektorX_Y + _Y_Prev * pImportKoordinaten.VektorY_Y, pImportKoordinaten.Origin_Z + _X_Prev * pImportKoordinaten.VektorX_Z + _Y_Prev * pImportKoordinaten.VektorY_Z)
        ' The previous point goes through the same steps. The earlier result has already been
        ' read, because this call reuses Kreuzpunkt.
        _Kreuz = Mathe.KreuzungsPunktEbene(ImportVektorInPt, ImportVektorIn, NeuesSystemPunkt, NeuesSystemVektor, Kreuzpunkt)
        If _Kreuz = True Then
            NeuerKnoten.X_Prev = (Kreuzpunkt.X - pCurrKoordinaten.Origin.X) * pCurrKoordinaten.VektorX.X + (Kreuzpunkt.Y - pCurrKoordinaten.Origin.Y) * pCurrKoordinaten.VektorX.Y + (Kreuzpunkt.Z - pCurrKoordinaten.Origin.Z) * pCurrKoordinaten.VektorX.Z
            NeuerKnoten.Y_Prev = (Kreuzpunkt.X - pCurrKoordinaten.Origin.X) * pCurrKoordinaten.VektorY.X + (Kreuzpunkt.Y - pCurrKoordinaten.Origin.Y) * pCurrKoordinaten.VektorY.Y + (Kreuzpunkt.Z - pCurrKoordinaten.Origin.Z) * pCurrKoordinaten.VektorY.Z
        Else
            NeuerKnoten.X_Prev = _X_Prev
            NeuerKnoten.Y_Prev = _Y_Prev
        End If
        'Import Punkt in 3d Koordinaten
        ImportVektorInPt = New AS_Point3d(pImportKoordinaten.Origin_X + _X_Next * pImportKoordinaten.VektorX_X + _Y_Next * pImportKoordinaten.VektorY_X, pImportKoordinaten.Origin_Y + _X_Next * pImportKoordinaten.VektorX_Y + _Y_Next * pImportKoordinaten.VektorY_Y, pImportKoordinaten.Origin_Z + _X_Next * pImportKoordinaten.VektorX_Z + _Y_Next * pImportKoordinaten.VektorY_Z)
        ' The next point goes through the same steps as the knot and the previous point.
        _Kreuz = Mathe.KreuzungsPunktEbene(ImportVektorInPt, ImportVektorIn, NeuesSystemPunkt, NeuesSystemVektor, Kreuzpunkt)
        If _Kreuz = True Then
            NeuerKnoten.X_Next = (Kreuzpunkt.X - pCurrKoordinaten.Origin.X) * pCurrKoordinaten.VektorX.X + (Kreuzpunkt.Y - pCurrKoordinaten.Origin.Y) * pCurrKoordinaten.VektorX.Y + (Kreuzpunkt.Z - pCurrKoordinaten.Origin.Z) * pCurrKoordinaten.VektorX.Z
            NeuerKnoten.Y_Next = (Kreuzpunkt.X - pCurrKoordinaten.Origin.X) * pCurrKoordinaten.VektorY.X + (Kreuzpunkt.Y - pCurrKoordinaten.Origin.Y) * pCurrKoordinaten.VektorY.Y + (Kreuzpunkt.Z - pCurrKoordinaten.Origin.Z) * pCurrKoordinaten.VektorY.Z
        Else
            NeuerKnoten.X_Next = _X_Next
            NeuerKnoten.Y_Next = _Y_Next
        End If


        ' The nv components, lengths, IsMarkiert, IsGeradeLinie and SetVektoren are not
        ' transferred, so they stay at their defaults in the copy.
        NeuerKnoten.IsEcke = _IsEcke
        NeuerKnoten.Neigung = _Neigung
        NeuerKnoten.RadiusType = _RadiusType
        NeuerKnoten.Radius = _Radius

        Return NeuerKnoten
    End Function
    ''' <summary>
    ''' Copies coordinates unchanged and, unlike the other overload, also copies IsMarkiert. The nv
    ''' components, lengths, IsGeradeLinie and SetVektoren are still left at their defaults.
    ''' </summary>
    Public Function Clone() As AS_BisetKnot
        Dim NeuerKnoten As New AS_BisetKnot(_X, _Y, _Kenn, _Color, _Type)
        ' X and Y repeat what the constructor set. The neighbour assignments matter, because the
        ' constructor had set them to the knot position.
        NeuerKnoten.X = _X
        NeuerKnoten.Y = _Y
        NeuerKnoten.X_Prev = _X_Prev
        NeuerKnoten.Y_Prev = _Y_Prev
        NeuerKnoten.X_Next = _X_Next
        NeuerKnoten.Y_Next = _Y_Next

        NeuerKnoten.IsEcke = _IsEcke
        NeuerKnoten.Neigung = _Neigung
        NeuerKnoten.RadiusType = _RadiusType
        NeuerKnoten.Radius = _Radius

        NeuerKnoten.IsMarkiert = _IsMarkiert
        Return NeuerKnoten
    End Function

End Class
