''' <summary>
''' Represents a single rectangular tenon or slot feature on a panel, placed on a reference plane
''' (Ebene) with a centre position, a direction vector, length, width, depth, tilt (Neigung) and a
''' side correction. The data constructor reads and GetData writes the same pair of export records,
''' so the feature can round-trip through an AS_ExportData array. Move, Rotate and SetOffsetZ change
''' the placement, and the work differs between side planes and top or bottom planes. GetFaces,
''' GetFaces3d, GetBizierKnots and SetBoundingbox turn the current placement into vertices, clip
''' faces, outline knots or a 2D box. GetFalz builds a matching rectangular pocket for side
''' features.
''' </summary>
Public Class AS_Zapfen
    ''' <summary>
    ''' Side correction for the width profile: Middle centres it on the axis, Right and Left put it
    ''' fully on one side. It is stored in export records as 0, 1 and 2 in that order.
    ''' </summary>
    Public Enum AS_Korrektur
        Middle = 0
        Right = 1
        Left = 2
    End Enum
    ''' <summary>
    ''' Exported in the first record's farb_sp, and read back from the same field.
    ''' </summary>
    Private _Priority As Integer = 0
    Private _Position As AS_Point2d
    Private _Laenge As Double
    Private _Breite As Double
    Private _WinkelVektor As AS_Vector2d
    Private _Tiefe As Double
    ''' <summary>
    ''' When True, the width used for geometry and for GetFalz is the plate thickness the caller
    ''' passes in, not _Breite.
    ''' </summary>
    Private _WithIsPlateStaerke As Boolean
    Private _Neigung As Double
    Private _Ebene As AS_PlattenEbene
    Private _Index As Integer = 0
    ''' <summary>
    ''' Created with the object so the property is never Nothing. It only holds meaningful values
    ''' after SetBoundingbox has run.
    ''' </summary>
    Private _BoundingBox2d As AS_BoundingBox2d = New AS_BoundingBox2d
    ''' <summary>
    ''' Defaults to Middle (enum value 0) when the data constructor meets an unknown farb_sp code.
    ''' </summary>
    Private _Korrektur As AS_Zapfen.AS_Korrektur
    Private _IsZinken As Boolean

    Public Property Priority() As Integer
        Get
            Return _Priority
        End Get
        Set(ByVal value As Integer)
            _Priority = value
        End Set
    End Property

    Public Property WithIsPlateStaerke() As Boolean
        Get
            Return _WithIsPlateStaerke
        End Get
        Set(ByVal value As Boolean)
            _WithIsPlateStaerke = value
        End Set
    End Property
    Public Property IsZinken() As Boolean
        Get
            Return _IsZinken
        End Get
        Set(ByVal value As Boolean)
            _IsZinken = value
        End Set
    End Property
    Public Property Korrektur() As AS_Zapfen.AS_Korrektur
        Get
            Return _Korrektur
        End Get
        Set(ByVal value As AS_Zapfen.AS_Korrektur)
            _Korrektur = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live instance that SetBoundingbox overwrites, not a snapshot.
    ''' </summary>
    Public ReadOnly Property BoundingBox2d() As AS_BoundingBox2d
        Get
            Return _BoundingBox2d
        End Get
    End Property
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property
    Public Property Position() As AS_Point2d
        Get
            Return _Position
        End Get
        Set(ByVal value As AS_Point2d)
            _Position = value
        End Set
    End Property
    Public Property WinkelVektor() As AS_Vector2d
        Get
            Return _WinkelVektor
        End Get
        Set(ByVal value As AS_Vector2d)
            _WinkelVektor = value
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
    Public Property Breite() As Double
        Get
            Return _Breite
        End Get
        Set(ByVal value As Double)
            _Breite = value
        End Set
    End Property
    Public Property Tiefe() As Double
        Get
            Return _Tiefe
        End Get
        Set(ByVal value As Double)
            _Tiefe = value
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
    Public Property Ebene() As AS_PlattenEbene
        Get
            Return _Ebene
        End Get
        Set(ByVal value As AS_PlattenEbene)
            _Ebene = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the feature from explicit values. Only the tilt is adjusted; every other argument is
    ''' stored as given.
    ''' </summary>
    Public Sub New(ByVal pStartPoint As AS_Point2d, ByVal pWinkelVektor As AS_Vector2d, ByVal pLaenge As Double, ByVal pBreite As Double, _
                    ByVal pTiefe As Double, ByVal pNeigung As Double, ByVal pEbene As AS_PlattenEbene, ByVal pKorrektur As AS_Zapfen.AS_Korrektur, _
                    ByVal pIsZinken As Boolean, ByVal pWithIsPlateStaerke As Boolean, ByVal pPriority As Integer)

        _Position = pStartPoint
        _WinkelVektor = pWinkelVektor
        _Tiefe = pTiefe
        ' A tilt within ParallelToleranz of 0 or 180 degrees is treated as upright and replaced by
        ' 90. With a positive tolerance, both 0 and 180 become 90.
        If pNeigung > 180.0# - AS_Static.ParallelToleranz Or pNeigung < 0.0# + AS_Static.ParallelToleranz Then
            _Neigung = 90
        Else
            _Neigung = pNeigung
        End If
        _Ebene = pEbene
        _Laenge = pLaenge
        _Breite = pBreite
        _Korrektur = pKorrektur
        _IsZinken = pIsZinken
        _WithIsPlateStaerke = pWithIsPlateStaerke
        _Priority = pPriority
    End Sub

    ''' <summary>
    ''' Reads two consecutive export records starting at dataIndex: first the plane and tilt, then
    ''' the feature geometry. On return, dataIndex points at the second record, so the caller must
    ''' advance it past that record. Unlike the other constructor, this one stores the tilt without
    ''' the 0/180 adjustment.
    ''' </summary>
    Public Sub New(ByRef dataIndex As Integer, ByRef pData() As AS_Panel.AS_ExportData)

        ' A sicht_sp code outside 0..4 leaves the plane type at VonOben.
        Dim tmp_ebene As AS_PlattenEbene.AS_EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonOben

        Select Case pData(dataIndex).sicht_sp
            Case 0
                tmp_ebene = AS_PlattenEbene.AS_EbenenTyp.VonOben
            Case 1
                tmp_ebene = AS_PlattenEbene.AS_EbenenTyp.VonUnten
            Case 2
                tmp_ebene = AS_PlattenEbene.AS_EbenenTyp.Seitlich
            Case 3
                tmp_ebene = AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
            Case 4
                tmp_ebene = AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
        End Select
        ' The plane's fourth argument comes from t2_sp, the same field where GetData writes the
        ' plane's Neigung.
        _Ebene = New AS_PlattenEbene(tmp_ebene, New AS_Point2d(pData(dataIndex).w1_sp, pData(dataIndex).h1_sp), _
                    New AS_Vector2d(pData(dataIndex).t1_sp, pData(dataIndex).w2_sp), pData(dataIndex).t2_sp)
        _Neigung = pData(dataIndex).wnkl_sp
        _Priority = pData(dataIndex).farb_sp

        ' The second record holds position, size, direction, depth and the flag codes.
        dataIndex += 1

        _Position = New AS_Point2d(pData(dataIndex).w1_sp, pData(dataIndex).h1_sp)
        _Laenge = pData(dataIndex).t1_sp
        _Breite = pData(dataIndex).w2_sp
        _WinkelVektor = New AS_Vector2d(pData(dataIndex).h2_sp, pData(dataIndex).t2_sp)
        _Tiefe = pData(dataIndex).wnkl_sp

        ' Only the code 1 counts as True. Any other value, including unexpected ones, reads as
        ' False, and the same holds for nr11_sp below.
        If pData(dataIndex).sicht_sp = 1 Then
            _WithIsPlateStaerke = True
        Else
            _WithIsPlateStaerke = False
        End If
        ' Codes other than 0, 1 and 2 leave _Korrektur at its field default, Middle.
        Select Case pData(dataIndex).farb_sp
            Case 0
                _Korrektur = AS_Zapfen.AS_Korrektur.Middle
            Case 1
                _Korrektur = AS_Zapfen.AS_Korrektur.Right
            Case 2
                _Korrektur = AS_Zapfen.AS_Korrektur.Left
        End Select

        If pData(dataIndex).nr11_sp = 1 Then
            _IsZinken = True
        Else
            _IsZinken = False
        End If
    End Sub

    ''' <summary>
    ''' Writes the mirror image of the data constructor: two records, each stamped with typeNr in
    ''' kenn_sp. dataIndex is incremented before each write, so it must point at the slot before the
    ''' first record and ends on the second record written.
    ''' </summary>
    Public Sub GetData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData() As AS_Panel.AS_ExportData)
        ' First record: plane position in w1/h1, plane vector in t1/w2, plane tilt in t2, own tilt
        ' in wnkl, plane type code in sicht and priority in farb.
        dataIndex += 1

        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = _Ebene.Position.X
        pData(dataIndex).h1_sp = _Ebene.Position.Y
        pData(dataIndex).t1_sp = _Ebene.Vektor.X
        pData(dataIndex).w2_sp = _Ebene.Vektor.Y
        pData(dataIndex).t2_sp = _Ebene.Neigung
        pData(dataIndex).wnkl_sp = _Neigung
        ' The type codes 0..4 here must stay in step with the Select Case in the data constructor,
        ' or a round trip changes the plane type.
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                pData(dataIndex).sicht_sp = 0
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                pData(dataIndex).sicht_sp = 1
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich
                pData(dataIndex).sicht_sp = 2
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
                pData(dataIndex).sicht_sp = 3
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                pData(dataIndex).sicht_sp = 4
        End Select
        pData(dataIndex).farb_sp = _Priority

        ' Second record: position in w1/h1, length in t1, width in w2, direction in h2/t2 and
        ' depth in wnkl, plus the flag codes.
        dataIndex += 1

        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = _Position.X
        pData(dataIndex).h1_sp = _Position.Y
        pData(dataIndex).t1_sp = _Laenge
        pData(dataIndex).w2_sp = _Breite
        pData(dataIndex).h2_sp = _WinkelVektor.X
        pData(dataIndex).t2_sp = _WinkelVektor.Y
        pData(dataIndex).wnkl_sp = _Tiefe

        If _WithIsPlateStaerke Then
            pData(dataIndex).sicht_sp = 1
        Else
            pData(dataIndex).sicht_sp = 0
        End If
        Select Case _Korrektur
            Case AS_Zapfen.AS_Korrektur.Middle
                pData(dataIndex).farb_sp = 0
            Case AS_Zapfen.AS_Korrektur.Right
                pData(dataIndex).farb_sp = 1
            Case AS_Zapfen.AS_Korrektur.Left
                pData(dataIndex).farb_sp = 2
        End Select
        If _IsZinken Then
            pData(dataIndex).nr11_sp = 1
        Else
            pData(dataIndex).nr11_sp = 0
        End If
    End Sub
    ''' <summary>
    ''' Applies an offset and a scale factor per axis, where a factor of -1 mirrors. Features on
    ''' side planes move with their plane; top and bottom features change their own position and
    ''' direction.
    ''' </summary>
    Public Sub Move(ByVal pX As Double, ByVal pFaktorX As Double, ByVal pY As Double, ByVal pFaktorY As Double)
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten

                _Ebene.Move(pX, pFaktorX, pY, pFaktorY)
                ' When exactly one factor is negative the side view is mirrored, so the local X of
                ' the position and of the direction flips. For example, factors (-1, 1) give a
                ' product of -1, and a position X of 30 becomes -30.
                If pFaktorX * pFaktorY < 0.0# Then
                    _Position.X = -_Position.X
                    _WinkelVektor = New AS_Vector2d(-_WinkelVektor.X, _WinkelVektor.Y)
                End If
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben

                ' Example: pX 10, factor -1 and position X 3 give 10 + 3 * -1 = 7.
                _Position.X = pX + _Position.X * pFaktorX
                _Position.Y = pY + _Position.Y * pFaktorY
                Dim tmp_x As Double = _WinkelVektor.X * pFaktorX
                Dim tmp_y As Double = _WinkelVektor.Y * pFaktorY
                Dim outX As Double
                Dim outY As Double
                ' The scaled direction replaces the stored one only when Mathe.VektorLaengs2d
                ' returns True. Otherwise the old direction is kept.
                If Mathe.VektorLaengs2d(0.0#, 0.0#, tmp_x, tmp_y, outX, outY) Then
                    _WinkelVektor = New AS_Vector2d(outX, outY)
                End If
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten

                _Position.X = pX + _Position.X * pFaktorX
                ' Bottom-view Y runs opposite to the panel Y, so the Y offset is subtracted here
                ' instead of added.
                _Position.Y = -pY + _Position.Y * pFaktorY
                Dim tmp_x As Double = _WinkelVektor.X * pFaktorX
                Dim tmp_y As Double = _WinkelVektor.Y * pFaktorY
                Dim outX As Double
                Dim outY As Double
                If Mathe.VektorLaengs2d(0.0#, 0.0#, tmp_x, tmp_y, outX, outY) Then
                    _WinkelVektor = New AS_Vector2d(outX, outY)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Writes five vertices, the four corners plus the first corner again to close the outline.
    ''' Each vertex has a top point (X/Y/Z) and a point lowered by the depth (UntenX/Y/Z), both
    ''' mapped through pKoordinaten. pDataIndex advances by 5, and nothing is written when the
    ''' length is not above IdentischToleranz.
    ''' </summary>
    Public Sub GetFaces(ByRef pDataIndex As Integer, ByVal pTypeNr As Integer, _
                        ByVal pIndex As Integer, ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, _
                        ByVal pPlattenStaerke As Double, ByRef pData() As AS_Panel.AS_ExportBisetVertex3d, _
                        ByVal pIsEnabled As Boolean)

        ' The profile's thickness across the direction is the width, or the plate thickness when
        ' WithIsPlateStaerke is set.
        Dim tmp_Staerke As Double = _Breite
        If _WithIsPlateStaerke Then
            tmp_Staerke = pPlattenStaerke
        End If

        Dim tmp_BaseX As Double = 0.0# 'left Bottom - End -
        Dim tmp_BaseY As Double = 0.0# 'left Bottom - End -
        Dim tmp_BaseZ As Double = 0.0# ' Bottom 
        Dim tmp_vectorX As Double = 0.0#
        Dim tmp_vectorY As Double = 0.0#
        Dim tmp_tiefe As Double = _Tiefe 'tech Tiefe abziehen vom Punkt (die Z Achse erhalten)
        ' Only a tilt above 90 by at least MatheParallelWinkelToleranz rescales the depth,
        ' dividing it by Mathe.Cos of that excess. Other tilts keep the plain depth.
        If _Neigung - 90 >= AS_Static.MatheParallelWinkelToleranz Then
            tmp_tiefe = _Tiefe / Mathe.Cos(_Neigung - 90)
        End If
        ' Example with thickness 20: Middle gives +10/-10, Right gives 0/-20 and Left gives +20/0.
        Dim hYPlus As Double = tmp_Staerke / 2.0#
        Dim hYMinus As Double = -tmp_Staerke / 2.0#
        Select Case _Korrektur
            Case AS_Zapfen.AS_Korrektur.Right
                hYPlus = 0
                hYMinus = -tmp_Staerke
            Case AS_Zapfen.AS_Korrektur.Left
                hYPlus = tmp_Staerke
                hYMinus = 0
        End Select
        Dim tmp_tiefenVektor As Double
        Dim tmp_laenge As Object = _Laenge
        ' An Object-typed length is compared and multiplied through late binding. Lengths at or
        ' below the tolerance produce no output.
        If tmp_laenge > AS_Static.IdentischToleranz Then
            Dim tmp_Koor As AS_CoordinatenSystem
            ' Local frame spanned by the length vector along WinkelVektor and tilted by Neigung.
            ' The corners below are expressed in its axes.
            tmp_Koor = New AS_CoordinatenSystem(New AS_Point2d(0.0#, 0.0#), New AS_Point2d(tmp_laenge * _WinkelVektor.X, tmp_laenge * _WinkelVektor.Y), _Neigung)

            ' Corner order 0..4 runs (-L/2, +), (+L/2, +), (+L/2, -), (-L/2, -) and back to the
            ' first. For L = 100 with Middle and thickness 20, that is (-50,10), (50,10),
            ' (50,-10), (-50,-10), (-50,10).
            For pos As Integer = 0 To 4
                Select Case pos
                    Case 0, 4
                        tmp_BaseX = -tmp_laenge / 2
                        tmp_BaseY = hYPlus
                    Case 1
                        tmp_BaseX = tmp_laenge / 2
                        tmp_BaseY = hYPlus
                    Case 2
                        tmp_BaseX = tmp_laenge / 2
                        tmp_BaseY = hYMinus
                    Case 3
                        tmp_BaseX = -tmp_laenge / 2
                        tmp_BaseY = hYMinus
                End Select

                Dim tmp_X As Object = tmp_Koor.Origin.X + tmp_BaseX * tmp_Koor.VektorX.X + tmp_BaseY * tmp_Koor.VektorY.X
                Dim tmp_Y As Object = tmp_Koor.Origin.Y + tmp_BaseX * tmp_Koor.VektorX.Y + tmp_BaseY * tmp_Koor.VektorY.Y
                Dim tmp_Z As Object = tmp_Koor.Origin.Z + tmp_BaseX * tmp_Koor.VektorX.Z + tmp_BaseY * tmp_Koor.VektorY.Z

                ' These three temporaries hold the bottom point's local X, Y and Z: the top point
                ' moved by -depth along the frame's Z axis.
                tmp_tiefenVektor = tmp_X + -tmp_tiefe * tmp_Koor.VektorZ.X
                tmp_vectorX = tmp_Y + -tmp_tiefe * tmp_Koor.VektorZ.Y
                tmp_BaseZ = tmp_Z + -tmp_tiefe * tmp_Koor.VektorZ.Z

                ' Colour carries the type number and Kenn the caller's index, so every vertex of
                ' the feature is tagged alike.
                pDataIndex += 1
                pData(pDataIndex).Color = pTypeNr
                pData(pDataIndex).Kenn = pIndex
                pData(pDataIndex).IsEnabled = pIsEnabled
                ' Local point to export space: origin plus each local coordinate times the
                ' matching pKoordinaten axis.
                pData(pDataIndex).X = pKoordinaten.Origin_X + tmp_X * pKoordinaten.VektorX_X + tmp_Y * pKoordinaten.VektorY_X + tmp_Z * pKoordinaten.VektorZ_X
                pData(pDataIndex).Y = pKoordinaten.Origin_Y + tmp_X * pKoordinaten.VektorX_Y + tmp_Y * pKoordinaten.VektorY_Y + tmp_Z * pKoordinaten.VektorZ_Y
                pData(pDataIndex).Z = pKoordinaten.Origin_Z + tmp_X * pKoordinaten.VektorX_Z + tmp_Y * pKoordinaten.VektorY_Z + tmp_Z * pKoordinaten.VektorZ_Z

                ' The same mapping applied to the lowered point gives the bottom of the same
                ' corner.
                pData(pDataIndex).UntenX = pKoordinaten.Origin_X + tmp_tiefenVektor * pKoordinaten.VektorX_X + tmp_vectorX * pKoordinaten.VektorY_X + tmp_BaseZ * pKoordinaten.VektorZ_X
                pData(pDataIndex).UntenY = pKoordinaten.Origin_Y + tmp_tiefenVektor * pKoordinaten.VektorX_Y + tmp_vectorX * pKoordinaten.VektorY_Y + tmp_BaseZ * pKoordinaten.VektorZ_Y
                pData(pDataIndex).UntenZ = pKoordinaten.Origin_Z + tmp_tiefenVektor * pKoordinaten.VektorX_Z + tmp_vectorX * pKoordinaten.VektorY_Z + tmp_BaseZ * pKoordinaten.VektorZ_Z
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds clip faces for a prism from the same corners as GetFaces: a top face, a bottom face
    ''' and four side quads. It returns an empty list when the length is not above
    ''' IdentischToleranz.
    ''' </summary>
    Public Function GetFaces3d(ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, _
                        ByVal pPlattenStaerke As Double) As System.Collections.ArrayList
        Dim tmpReturn As New System.Collections.ArrayList

        Dim tmp_Staerke As Double = _Breite
        If _WithIsPlateStaerke Then
            tmp_Staerke = pPlattenStaerke
        End If
        Dim tmp_tiefe As Double = _Tiefe 'tech Tiefe abziehen vom Punkt (die Z Achse erhalten)
        If _Neigung - 90 >= AS_Static.MatheParallelWinkelToleranz Then
            tmp_tiefe = _Tiefe / Mathe.Cos(_Neigung - 90)
        End If

        Dim hYPlus As Double = tmp_Staerke / 2.0#
        Dim hYMinus As Double = -tmp_Staerke / 2.0#
        Select Case _Korrektur
            Case AS_Zapfen.AS_Korrektur.Right
                hYPlus = 0
                hYMinus = -tmp_Staerke
            Case AS_Zapfen.AS_Korrektur.Left
                hYPlus = tmp_Staerke
                hYMinus = 0
        End Select
        Dim tmp_laenge As Object = _Laenge
        If tmp_laenge > AS_Static.IdentischToleranz Then
            Dim tmp_BaseX As Double = 0.0# 'left Bottom - End -
            Dim tmp_BaseY As Double = 0.0# 'left Bottom - End -
            Dim tmp_BaseZ As Double = 0.0# ' Bottom 
            Dim tmp_tiefenVektor As Double = 0.0#
            Dim tmp_vectorX As Double = 0.0#
            Dim tmp_PrevX_o As Double = 0.0#
            Dim tmp_PrevY_o As Double = 0.0#
            Dim tmp_PrevZ_o As Double = 0.0#
            Dim tmp_PrevX_u As Double = 0.0#
            Dim tmp_PrevY_u As Double = 0.0#
            Dim tmp_PrevZ_u As Double = 0.0#

            'Stirnseit oben
            Dim tmp_ebene0 As New AS_Face_vi(New AS_Vector3d(pKoordinaten.VektorZ_X, pKoordinaten.VektorZ_Y, pKoordinaten.VektorZ_Z), _
                                                AS_Face_vi.Typ.Clip, 0)
            ' The bottom face gets the opposite normal and index 1. The side faces then take
            ' indices 2 to 5 from tmp_Index.
            Dim tmp_ebene1 As New AS_Face_vi(New AS_Vector3d(-pKoordinaten.VektorZ_X, -pKoordinaten.VektorZ_Y, -pKoordinaten.VektorZ_Z), _
                                                AS_Face_vi.Typ.Clip, 1)
            Dim tmp_Index As Integer = 1

            Dim tmp_Koor As AS_CoordinatenSystem
            tmp_Koor = New AS_CoordinatenSystem(New AS_Point2d(0.0#, 0.0#), New AS_Point2d(tmp_laenge * _WinkelVektor.X, tmp_laenge * _WinkelVektor.Y), _Neigung)

            For pos As Integer = 0 To 4
                Select Case pos
                    Case 0, 4
                        tmp_BaseX = -tmp_laenge / 2
                        tmp_BaseY = hYPlus
                    Case 1
                        tmp_BaseX = tmp_laenge / 2
                        tmp_BaseY = hYPlus
                    Case 2
                        tmp_BaseX = tmp_laenge / 2
                        tmp_BaseY = hYMinus
                    Case 3
                        tmp_BaseX = -tmp_laenge / 2
                        tmp_BaseY = hYMinus
                End Select

                Dim tmp_X As Object = tmp_Koor.Origin.X + tmp_BaseX * tmp_Koor.VektorX.X + tmp_BaseY * tmp_Koor.VektorY.X
                Dim tmp_Y As Object = tmp_Koor.Origin.Y + tmp_BaseX * tmp_Koor.VektorX.Y + tmp_BaseY * tmp_Koor.VektorY.Y
                Dim tmp_Z As Object = tmp_Koor.Origin.Z + tmp_BaseX * tmp_Koor.VektorX.Z + tmp_BaseY * tmp_Koor.VektorY.Z

                tmp_tiefenVektor = tmp_X + -tmp_tiefe * tmp_Koor.VektorZ.X
                tmp_vectorX = tmp_Y + -tmp_tiefe * tmp_Koor.VektorZ.Y
                tmp_BaseZ = tmp_Z + -tmp_tiefe * tmp_Koor.VektorZ.Z

                Dim tmp_X_o As Double = pKoordinaten.Origin_X + tmp_X * pKoordinaten.VektorX_X + tmp_Y * pKoordinaten.VektorY_X + tmp_Z * pKoordinaten.VektorZ_X
                Dim tmp_Y_o As Double = pKoordinaten.Origin_Y + tmp_X * pKoordinaten.VektorX_Y + tmp_Y * pKoordinaten.VektorY_Y + tmp_Z * pKoordinaten.VektorZ_Y
                Dim tmp_Z_o As Double = pKoordinaten.Origin_Z + tmp_X * pKoordinaten.VektorX_Z + tmp_Y * pKoordinaten.VektorY_Z + tmp_Z * pKoordinaten.VektorZ_Z

                Dim tmp_X_u As Double = pKoordinaten.Origin_X + tmp_tiefenVektor * pKoordinaten.VektorX_X + tmp_vectorX * pKoordinaten.VektorY_X + tmp_BaseZ * pKoordinaten.VektorZ_X
                Dim tmp_Y_u As Double = pKoordinaten.Origin_Y + tmp_tiefenVektor * pKoordinaten.VektorX_Y + tmp_vectorX * pKoordinaten.VektorY_Y + tmp_BaseZ * pKoordinaten.VektorZ_Y
                Dim tmp_Z_u As Double = pKoordinaten.Origin_Z + tmp_tiefenVektor * pKoordinaten.VektorX_Z + tmp_vectorX * pKoordinaten.VektorY_Z + tmp_BaseZ * pKoordinaten.VektorZ_Z

                ' The repeated closing corner (pos 4) is left out of the top and bottom faces, so
                ' each gets exactly four vertices.
                If pos < 4 Then
                    tmp_ebene0.Add(tmp_X_o, tmp_Y_o, tmp_Z_o)
                    tmp_ebene1.Add(tmp_X_u, tmp_Y_u, tmp_Z_u)
                End If
                ' From the second corner on, each side quad joins the current corner to the
                ' previous one, so pos 1..4 yield the four sides with the last side closing back
                ' to corner 0.
                If pos > 0 Then
                    tmp_Index += 1
                    Dim tmp_ebene As New AS_Face_vi(New AS_Vector3d(pKoordinaten.VektorZ_X, pKoordinaten.VektorZ_Y, pKoordinaten.VektorZ_Z), _
                                                    AS_Face_vi.Typ.Clip, tmp_Index)
                    tmp_ebene.Add(tmp_X_o, tmp_Y_o, tmp_Z_o)
                    tmp_ebene.Add(tmp_X_u, tmp_Y_u, tmp_Z_u)

                    ' Vertex order top, bottom, previous bottom, previous top runs round the quad
                    ' without crossing. The previous values come from the end of the prior
                    ' iteration, which is why pos 0 makes no face.
                    tmp_ebene.Add(tmp_PrevX_u, tmp_PrevY_u, tmp_PrevZ_u)
                    tmp_ebene.Add(tmp_PrevX_o, tmp_PrevY_o, tmp_PrevZ_o)

                    tmp_ebene.UpdateOrigVektor()
                    tmpReturn.Add(tmp_ebene)
                End If

                tmp_PrevX_o = tmp_X_o
                tmp_PrevY_o = tmp_Y_o
                tmp_PrevZ_o = tmp_Z_o
                tmp_PrevX_u = tmp_X_u
                tmp_PrevY_u = tmp_Y_u
                tmp_PrevZ_u = tmp_Z_u
            Next
            ' The top and bottom faces are inserted at the front, giving the list order top,
            ' bottom, then the four sides.
            tmpReturn.Insert(0, tmp_ebene1)
            tmpReturn.Insert(0, tmp_ebene0)
        End If

        Return tmpReturn
    End Function

    ''' <summary>
    ''' Rotates by a direction vector about the origin. Side features rotate only their plane; top
    ''' and bottom features rotate their own position and direction.
    ''' </summary>
    Public Sub Rotate(ByVal pVektorX As Double, ByVal pVektorY As Double)
        Dim outX As Double = 0.0#
        Dim outY As Double = 0.0#
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                _Ebene.Rotate(pVektorX, pVektorY)
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben

                ' Mathe.TransformBy is given the rotation rows (pVektorX, pVektorY) and
                ' (-pVektorY, pVektorX). Both results are computed before _Position is
                ' overwritten, so the second call still sees the old coordinates.
                outX = Mathe.TransformBy(0.0#, 0.0#, pVektorX, pVektorY, _Position.X, _Position.Y)
                outY = Mathe.TransformBy(0.0#, 0.0#, -pVektorY, pVektorX, _Position.X, _Position.Y)
                _Position.X = outX
                _Position.Y = outY

                outX = Mathe.TransformBy(0.0#, 0.0#, pVektorX, pVektorY, _WinkelVektor.X, _WinkelVektor.Y)
                outY = Mathe.TransformBy(0.0#, 0.0#, -pVektorY, pVektorX, _WinkelVektor.X, _WinkelVektor.Y)
                _WinkelVektor = New AS_Vector2d(outX, outY)
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                ' For bottom features, Y is negated before rotating and again afterwards, so the
                ' rotation acts in the mirrored bottom-view frame.
                outX = Mathe.TransformBy(0.0#, 0.0#, pVektorX, pVektorY, _Position.X, -_Position.Y)
                outY = Mathe.TransformBy(0.0#, 0.0#, -pVektorY, pVektorX, _Position.X, -_Position.Y)
                _Position.X = outX
                _Position.Y = -outY

                outX = Mathe.TransformBy(0.0#, 0.0#, pVektorX, pVektorY, _WinkelVektor.X, -_WinkelVektor.Y)
                outY = Mathe.TransformBy(0.0#, 0.0#, -pVektorY, pVektorX, _WinkelVektor.X, -_WinkelVektor.Y)
                _WinkelVektor = New AS_Vector2d(outX, -outY)
        End Select
    End Sub

    ''' <summary>
    ''' Appends the outline knots only when both length and width reach IdentischToleranz and the
    ''' feature's Z axis faces the export Z axis.
    ''' </summary>
    Public Function GetKnots(ByRef pKnots() As AS_Panel.AS_ExportBisetKnot, ByRef pLineIndex As Integer, ByVal currCoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal exportCoordinaten As AS_CoordinatenSystem) As Boolean
        Dim tmp As Integer
        If _Breite >= AS_Static.IdentischToleranz AndAlso _
            _Laenge >= AS_Static.IdentischToleranz Then
            tmp = 0
        Else
            tmp = 1
        End If
        If tmp Then Return False
        ' Dot product of the two Z axes. Below 0.1 the feature is perpendicular to the export view
        ' or faces away from it (for example, a value of 0 or -1), so no knots are written.
        Dim tmp_pdk As Double = currCoordinaten.VektorZ_X * exportCoordinaten.VektorZ.X + currCoordinaten.VektorZ_Y * exportCoordinaten.VektorZ.Y + currCoordinaten.VektorZ_Z * exportCoordinaten.VektorZ.Z
        If tmp_pdk < 0.1 Then Return False
        GetBizierKnots(pKnots, pLineIndex, currCoordinaten, exportCoordinaten, 2)
        Return True
    End Function

    ''' <summary>
    ''' Writes four corner knots, advancing pLineIndex by 4. pType selects the output space: 0 is
    ''' the feature's own axes, 1 is the currCoordinaten plane and 2 is projected into
    ''' exportCoordinaten. Only corners 0 to 3 are visited, so the outline is not closed by a
    ''' repeated knot.
    ''' </summary>
    Public Sub GetBizierKnots(ByRef pKnots() As AS_Panel.AS_ExportBisetKnot, ByRef pLineIndex As Integer, ByVal currCoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal exportCoordinaten As AS_CoordinatenSystem, ByVal pType As Integer)
        Dim tmp_X As Double = 0.0#
        Dim tmp_Y As Double = 0.0#
        Dim tmp_Z As Double = 0.0#
        Dim tmp_vectorX As Double = 0.0#
        Dim tmp_vectorY As Double = 0.0#
        Dim tmp_laenge As Double = 0.0#
        Dim tmp_breite As Double = 0.0#
        For pos As Integer = 0 To 3
            Select Case pos
                Case 0, 4
                    tmp_laenge = _Laenge / 2
                    tmp_breite = _Breite / 2
                Case 1
                    tmp_laenge = _Laenge / 2
                    tmp_breite = -_Breite / 2
                Case 2
                    tmp_laenge = -_Laenge / 2
                    tmp_breite = -_Breite / 2
                Case 3
                    tmp_laenge = -_Laenge / 2
                    tmp_breite = _Breite / 2
            End Select

            ' Corners lie at +/-L/2 along WinkelVektor and +/-B/2 along its left normal (-Y, X).
            ' With direction (1,0), L 100 and B 20, they are (50,10), (50,-10), (-50,-10),
            ' (-50,10), centred on the origin and not offset by Position.
            tmp_vectorX = tmp_laenge * _WinkelVektor.X + tmp_breite * -_WinkelVektor.Y
            tmp_vectorY = tmp_laenge * _WinkelVektor.Y + tmp_breite * _WinkelVektor.X

            pLineIndex += 1
            ' For any other pType, X and Y keep whatever the array already held, and only the
            ' fields below are set.
            Select Case pType
                Case 0
                    pKnots(pLineIndex).X = tmp_vectorX
                    pKnots(pLineIndex).Y = tmp_vectorY
                Case 1
                    pKnots(pLineIndex).X = currCoordinaten.Origin_X + tmp_vectorX * currCoordinaten.VektorX_X + tmp_vectorY * currCoordinaten.VektorY_X
                    pKnots(pLineIndex).Y = currCoordinaten.Origin_Y + tmp_vectorX * currCoordinaten.VektorX_Y + tmp_vectorY * currCoordinaten.VektorY_Y
                Case 2

                    tmp_X = currCoordinaten.Origin_X + tmp_vectorX * currCoordinaten.VektorX_X + tmp_vectorY * currCoordinaten.VektorY_X
                    tmp_Y = currCoordinaten.Origin_Y + tmp_vectorX * currCoordinaten.VektorX_Y + tmp_vectorY * currCoordinaten.VektorY_Y
                    tmp_Z = currCoordinaten.Origin_Z + tmp_vectorX * currCoordinaten.VektorX_Z + tmp_vectorY * currCoordinaten.VektorY_Z
                    ' The corner is first placed in 3D through currCoordinaten. Then its offset
                    ' from the export origin is dotted with the export X and Y axes to give 2D
                    ' export coordinates.
                    pKnots(pLineIndex).X = (tmp_X - exportCoordinaten.Origin.X) * exportCoordinaten.VektorX.X _
                                        + (tmp_Y - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorX.Y _
                                        + (tmp_Z - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorX.Z

                    pKnots(pLineIndex).Y = (tmp_X - exportCoordinaten.Origin.X) * exportCoordinaten.VektorY.X _
                                        + (tmp_Y - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorY.Y _
                                        + (tmp_Z - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorY.Z
            End Select
            ' Control points equal to the knot itself, together with IsEcke and a zero radius,
            ' describe sharp straight corners.
            pKnots(pLineIndex).X_Prev = pKnots(pLineIndex).X
            pKnots(pLineIndex).Y_Prev = pKnots(pLineIndex).Y
            pKnots(pLineIndex).X_Next = pKnots(pLineIndex).X
            pKnots(pLineIndex).Y_Next = pKnots(pLineIndex).Y
            pKnots(pLineIndex).Kenn = 0
            pKnots(pLineIndex).Color = 0
            pKnots(pLineIndex).TypNr = 0
            pKnots(pLineIndex).IsEcke = True
            pKnots(pLineIndex).IsMarkiert = False
            pKnots(pLineIndex).RadiusTyp = 0
            pKnots(pLineIndex).Radius = 0
            pKnots(pLineIndex).Neigung = 0
        Next
    End Sub

    ''' <summary>
    ''' Recomputes BoundingBox2d from the four footprint corners mapped through the X/Y part of
    ''' pKoordinaten. It uses _Breite and _Tiefe as stored, without the plate-thickness option, the
    ''' correction or the tilt-adjusted depth.
    ''' </summary>
    Public Sub SetBoundingbox(ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem)
        Dim tmp_X As Double = 0.0#
        Dim tmp_Y As Double = 0.0#
        Dim tmp_Z As Double = 0.0#
        Dim tmp_vectorX As Double = 0.0#
        Dim tmp_vectorY As Double = 0.0#
        Dim tmp_laenge As Double = 0.0#
        Dim tmp_breite As Double = 0.0#
        For pos As Integer = 0 To 3
            Select Case pos
                Case 0, 4
                    tmp_laenge = _Laenge / 2
                    tmp_breite = _Breite / 2
                Case 1
                    tmp_laenge = _Laenge / 2
                    tmp_breite = -_Breite / 2
                Case 2
                    tmp_laenge = -_Laenge / 2
                    tmp_breite = -_Breite / 2
                Case 3
                    tmp_laenge = -_Laenge / 2
                    tmp_breite = _Breite / 2
            End Select

            tmp_vectorX = tmp_laenge * _WinkelVektor.X + tmp_breite * -_WinkelVektor.Y
            tmp_vectorY = tmp_laenge * _WinkelVektor.Y + tmp_breite * _WinkelVektor.X

            tmp_X = pKoordinaten.Origin_X + tmp_vectorX * pKoordinaten.VektorX_X + tmp_vectorY * pKoordinaten.VektorY_X
            tmp_Y = pKoordinaten.Origin_Y + tmp_vectorX * pKoordinaten.VektorX_Y + tmp_vectorY * pKoordinaten.VektorY_Y

            ' The first corner resets the box so that values from a previous call do not survive.
            ' Later corners only widen it.
            If pos = 0 Then
                _BoundingBox2d.MinX = tmp_X
                _BoundingBox2d.MaxX = tmp_X
                _BoundingBox2d.MinY = tmp_Y
                _BoundingBox2d.MaxY = tmp_Y
            Else
                _BoundingBox2d.MinX = Math.Min(tmp_X, _BoundingBox2d.MinX)
                _BoundingBox2d.MaxX = Math.Max(tmp_X, _BoundingBox2d.MaxX)
                _BoundingBox2d.MinY = Math.Min(tmp_Y, _BoundingBox2d.MinY)
                _BoundingBox2d.MaxY = Math.Max(tmp_Y, _BoundingBox2d.MaxY)
            End If

            ' Each corner is also pushed by -depth along the X/Y components of the frame's Z axis.
            ' A tilted frame therefore widens the box by the depth's projection, while a frame
            ' with Z straight up adds nothing.
            tmp_vectorX = tmp_X + -_Tiefe * pKoordinaten.VektorZ_X
            tmp_vectorY = tmp_Y + -_Tiefe * pKoordinaten.VektorZ_Y
            _BoundingBox2d.MinX = Math.Min(tmp_vectorX, _BoundingBox2d.MinX)
            _BoundingBox2d.MaxX = Math.Max(tmp_vectorX, _BoundingBox2d.MaxX)
            _BoundingBox2d.MinY = Math.Min(tmp_vectorY, _BoundingBox2d.MinY)
            _BoundingBox2d.MaxY = Math.Max(tmp_vectorY, _BoundingBox2d.MaxY)
        Next
    End Sub
    ''' <summary>
    ''' Sets the local Y of side features from the offset: negative for Seitlich, zero for
    ''' SeitlichMitte and positive for SeitlichUnten. Top and bottom features are left unchanged.
    ''' </summary>
    Public Sub SetOffsetZ(ByVal OffsetZ As Double)
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich
                _Position.Y = -OffsetZ
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
                _Position.Y = 0
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                _Position.Y = OffsetZ
        End Select
    End Sub

    ''' <summary>
    ''' The conversion back to an offset is left entirely to the plane.
    ''' </summary>
    Public Function GetOffsetZ() As Double
        Return _Ebene.GetOffsetZ(_Position.Y)
    End Function

    ''' <summary>
    ''' For a side feature whose direction is parallel to local X, builds the rebate pocket that
    ''' lies above (pIsOben) or below the feature's thickness band. Returns True and assigns pTasche
    ''' only when the remaining material exceeds MinFalzThickness; otherwise pTasche is left
    ''' untouched.
    ''' </summary>
    Public Function GetFalz(ByVal pStaerke As Double, ByVal pIsOben As Boolean, ByRef pTasche As AS_RechteckTasche) As Boolean
        If _Ebene.IsSeitlich AndAlso _
            Math.Abs(_WinkelVektor.Y) < AS_Static.ParallelToleranz Then
            Dim tmp_Depth As Double
            Dim tmp_DepthMitte As Double
            Dim tmp_DepthPlus As Double
            Dim tmp_Staerke As Double
            ' tmp_Depth is the distance of the band's reference from the top face: -Y for
            ' Seitlich, thickness minus Y for SeitlichUnten and half the thickness for
            ' SeitlichMitte.
            tmp_Depth = -_Position.Y
            If _Ebene.Typ = AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten Then
                tmp_Depth = pStaerke - _Position.Y
            ElseIf _Ebene.Typ = AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte Then
                tmp_Depth = pStaerke / 2
            End If
            tmp_Staerke = _Breite
            If _WithIsPlateStaerke Then
                tmp_Staerke = pStaerke
            End If
            ' Example: plate 20, Seitlich, Y -5, width 6 and Middle give depth 5 and a band from 2
            ' to 8.
            tmp_DepthMitte = tmp_Depth - tmp_Staerke / 2
            tmp_DepthPlus = tmp_Depth + tmp_Staerke / 2
            ' The offsets here run in the opposite sense to GetFaces. Right puts the band from
            ' depth to depth + thickness, and Left puts it from depth - thickness to depth.
            Select Case _Korrektur
                Case AS_Zapfen.AS_Korrektur.Right
                    tmp_DepthMitte = tmp_Depth
                    tmp_DepthPlus = tmp_Depth + tmp_Staerke
                Case AS_Zapfen.AS_Korrektur.Left
                    tmp_DepthMitte = tmp_Depth - tmp_Staerke
                    tmp_DepthPlus = tmp_Depth

            End Select
            Dim tmp_breite As Double = 0.0#
            Dim tmp_posX As Double = 0
            ' Above the band, the pocket width is the band's start. In the example that is 2, with
            ' its centre at 1.
            If pIsOben AndAlso tmp_DepthMitte > AS_Static.MinFalzThickness Then
                tmp_breite = tmp_DepthMitte
                tmp_posX = tmp_breite / 2.0#
            ElseIf pIsOben = False AndAlso pStaerke - tmp_DepthPlus > AS_Static.MinFalzThickness Then
                tmp_breite = pStaerke - tmp_DepthPlus
                tmp_posX = -tmp_breite / 2.0#
            End If

            If tmp_breite > 0 Then
                Dim tmp_ebene As AS_PlattenEbene = Nothing
                ' The pocket plane sits at the feature's depth along the plane vector and faces
                ' back the opposite way, typed Seitlich above and SeitlichUnten below.
                If pIsOben Then
                    tmp_ebene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, _
                                        New AS_Point2d(_Ebene.Position.X + _Tiefe * _Ebene.Vektor.X, _Ebene.Position.Y + _Tiefe * _Ebene.Vektor.Y), _
                                        New AS_Vector2d(-_Ebene.Vektor.X, -_Ebene.Vektor.Y), 90.0#)
                Else
                    tmp_ebene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten, _
                                        New AS_Point2d(_Ebene.Position.X + _Tiefe * _Ebene.Vektor.X, _Ebene.Position.Y + _Tiefe * _Ebene.Vektor.Y), _
                                        New AS_Vector2d(-_Ebene.Vektor.X, -_Ebene.Vektor.Y), 90.0#)
                End If
                ' The pocket keeps the feature's length and depth and is placed at -tmp_posX
                ' across the new plane, so it lines up with the band edge computed above.
                pTasche = New AS_RechteckTasche(New AS_Point2d(0, -tmp_posX), _
                                New AS_Vector2d(1.0#, 0.0#), _
                                _Laenge, tmp_breite, _Tiefe, _
                                90.0#, False, tmp_ebene, AS_RechteckTasche.AS_Korrektur.Middle, 0)
                pTasche.IsZapfenFalz = True
                Return True
            End If
        End If
        ' Reached for non-side planes, non-parallel directions or a remaining width too thin to
        ' cut.
        Return False
    End Function
End Class
