' Models one drilled hole on a panel plane, with its position, diameter, depth, inclination,
' direction vector, through-flag and owning plane. It is built either directly or from two
' consecutive save records. GetData and GetSaveData write that same two-record layout back: first
' a plane record, then a hole record. CreateCircle fills _CirclePoints with a polygon of 8 or 16
' points around the origin. GetFaces and GetFaces3d map that polygon into 3D through a frame built
' from the hole's direction vector and inclination, combined with the panel's export coordinate
' system. Move, Rotate and SetOffsetZ edit the hole according to the plane type, and side planes
' hand most of the work to the plane object.
Option Strict On

Imports System
Imports Microsoft.VisualBasic

Public Class AS_Bohrung

    Private _Priority As Integer = 0
    Private _Position As AS_Point2d
    Private _WinkelVektor As AS_Vector2d
    Private _DN As Double
    Private _FacesCount As Integer
    Private _Tiefe As Double
    Private _IsDrillThrough As Boolean
    Private _Neigung As Double
    Private _Ebene As AS_PlattenEbene
    ''' <summary>
    ''' Polygon points of the hole outline, with x in column 0 and y in column 1. There are room for
    ''' 16 rows, but only the first _FacesCount rows are read, so with 8 faces rows 8 to 15 are
    ''' ignored.
    ''' </summary>
    Private _CirclePoints(15, 1) As Double
    Private _Index As Integer = 0

    Public Property Priority() As Integer
        Get
            Return _Priority
        End Get
        Set(ByVal Value As Integer)
            _Priority = Value
        End Set
    End Property
    Public Property IsDrillThrough() As Boolean
        Get
            Return _IsDrillThrough
        End Get
        Set(ByVal Value As Boolean)
            _IsDrillThrough = Value
        End Set
    End Property
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal Value As Integer)
            _Index = Value
        End Set
    End Property
    Public ReadOnly Property FacesCount() As Integer
        Get
            Return _FacesCount
        End Get
    End Property
    Public Property Position() As AS_Point2d
        Get
            Return _Position
        End Get
        Set(ByVal Value As AS_Point2d)
            _Position = Value
        End Set
    End Property

    Public Property WinkelVektor() As AS_Vector2d
        Get
            Return _WinkelVektor
        End Get
        Set(ByVal Value As AS_Vector2d)
            _WinkelVektor = Value
        End Set
    End Property

    Public Property DN() As Double
        Get
            Return _DN
        End Get
        Set(ByVal Value As Double)
            _DN = Value
        End Set
    End Property

    Public Property Tiefe() As Double
        Get
            Return _Tiefe
        End Get
        Set(ByVal Value As Double)
            _Tiefe = Value
        End Set
    End Property

    Public Property Neigung() As Double
        Get
            Return _Neigung
        End Get
        Set(ByVal Value As Double)
            _Neigung = Value
        End Set
    End Property

    Public Property Ebene() As AS_PlattenEbene
        Get
            Return _Ebene
        End Get
        Set(ByVal Value As AS_PlattenEbene)
            _Ebene = Value
        End Set
    End Property

    ''' <summary>
    ''' After all fields are set, CreateCircle builds the outline, so _DN must be assigned before
    ''' that call.
    ''' </summary>
    Public Sub New(ByVal pStartPoint As AS_Point2d, ByVal pWinkelVektor As AS_Vector2d, ByVal pDN As Double, ByVal pTiefe As Double, ByVal pNeigung As Double, ByVal pIsDrillThrough As Boolean, ByVal pEbene As AS_PlattenEbene, ByVal pPriority As Integer)
        _Position = pStartPoint
        _WinkelVektor = pWinkelVektor
        _Tiefe = pTiefe
        _IsDrillThrough = pIsDrillThrough
        _Position = pStartPoint
        ' Inclinations within tolerance of 0, or above 180 minus tolerance, are replaced by 90.
        ' For example, pNeigung 0 becomes 90, while 45 stays 45.
        If pNeigung > 180 - AS_Static.ParallelToleranz Or pNeigung < 0 + AS_Static.ParallelToleranz Then
            _Neigung = 90
        Else
            _Neigung = pNeigung

        End If
        _Ebene = pEbene
        _DN = pDN
        _Priority = pPriority

        CreateCircle()
    End Sub

    ''' <summary>
    ''' Reads two consecutive records starting at dataIndex: the first describes the plane and the
    ''' second the hole. On return dataIndex points at the hole record, so the caller must still
    ''' step past it.
    ''' </summary>
    Public Sub New(ByRef dataIndex As Integer, ByRef pData() As AS_Panel.AS_SaveData)
        Dim pSicht As AS_PlattenEbene.AS_EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonOben
        ' Sicht codes 0 to 4 map to the plane types in the same order GetSaveData writes them. Any
        ' other code leaves the VonOben default.
        Select Case pData(dataIndex).Sicht
            Case 0
                pSicht = AS_PlattenEbene.AS_EbenenTyp.VonOben
            Case 1
                pSicht = AS_PlattenEbene.AS_EbenenTyp.VonUnten
            Case 2
                pSicht = AS_PlattenEbene.AS_EbenenTyp.Seitlich
            Case 3
                pSicht = AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
            Case 4
                pSicht = AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten

        End Select
        ' The plane takes its position from X1/Y1, its vector from Z1/X2 and its inclination from
        ' Z2, mirroring the plane record that GetSaveData writes.
        _Ebene = New AS_PlattenEbene(pSicht, New AS_Point2d(CDbl(pData(dataIndex).X1), CDbl(pData(dataIndex).Y1)), _
                                                        New AS_Vector2d(CDbl(pData(dataIndex).Z1), CDbl(pData(dataIndex).X2)), _
                                                            pData(dataIndex).Z2)

        _Neigung = pData(dataIndex).Wnkl
        _Priority = pData(dataIndex).Farb

        ' Moves to the hole record. Its field layout matches the second record written by
        ' GetSaveData.
        dataIndex += 1
        _Position = New AS_Point2d(CDbl(pData(dataIndex).X1), CDbl(pData(dataIndex).Y1))
        _DN = CDbl(pData(dataIndex).Z1)
        ' Called once _DN is known, because the face count and radius both depend on the diameter.
        CreateCircle()
        ' The hole record's X2 supplies the inclination stored by GetSaveData and overwrites the
        ' value read above. No clamping to 90 happens here, unlike the other constructor.
        _Neigung = pData(dataIndex).X2
        _WinkelVektor = New AS_Vector2d(CDbl(pData(dataIndex).Y2), CDbl(pData(dataIndex).Z2))
        _Tiefe = pData(dataIndex).Wnkl
        ' Sicht 1 in the hole record marks a through hole, and any other value means a blind hole.
        If pData(dataIndex).Sicht = 1 Then
            _IsDrillThrough = True
        Else
            _IsDrillThrough = False
        End If
    End Sub

    ''' <summary>
    ''' Diameters above MaxBohrungsDn8 get 16 segments, and smaller ones get 8. The circle is
    ''' centered at the origin with radius DN/2, so DN 10 yields points at distance 5. Faces are
    ''' always built from the points this method last wrote.
    ''' </summary>
    Public Sub CreateCircle()
        If _DN > AS_Static.MaxBohrungsDn8 Then
            _FacesCount = 16
        Else
            _FacesCount = 8
        End If

        Dim pCircle As New AS_Circle(0, 0, _DN / 2)
        pCircle.GetCirclePoints(_FacesCount, True, _CirclePoints, AS_Static.IdentischToleranz)
    End Sub
    ''' <summary>
    ''' Pre-increments dataIndex, so the caller passes the last used slot. Two records are appended,
    ''' and dataIndex ends on the second one. All values are narrowed to Single.
    ''' </summary>
    Public Sub GetData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData() As AS_Panel.AS_ExportData)

        dataIndex += 1
        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = CSng(_Ebene.Position.X)
        pData(dataIndex).h1_sp = CSng(_Ebene.Position.Y)
        pData(dataIndex).t1_sp = CSng(_Ebene.Vektor.X)
        pData(dataIndex).w2_sp = CSng(_Ebene.Vektor.Y)
        pData(dataIndex).t2_sp = CSng(_Ebene.Neigung)
        ' Inverse of the Sicht mapping read by the second constructor: 0 VonOben, 1 VonUnten, 2
        ' Seitlich, 3 SeitlichMitte, 4 SeitlichUnten.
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

        ' The hole record carries position, diameter, inclination, direction vector and depth. The
        ' through-flag is encoded as sicht 1 or 0.
        dataIndex += 1
        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = CSng(_Position.X)
        pData(dataIndex).h1_sp = CSng(_Position.Y)
        pData(dataIndex).t1_sp = CSng(_DN)
        pData(dataIndex).w2_sp = CSng(_Neigung)
        pData(dataIndex).h2_sp = CSng(_WinkelVektor.X)
        pData(dataIndex).t2_sp = CSng(_WinkelVektor.Y)
        pData(dataIndex).wnkl_sp = CSng(_Tiefe)
        If _IsDrillThrough Then
            pData(dataIndex).sicht_sp = 1
        Else
            pData(dataIndex).sicht_sp = 0
        End If
    End Sub

    ''' <summary>
    ''' Same two-record layout as GetData, but into save records. The second constructor reads these
    ''' fields back by position, so any change here must be mirrored there.
    ''' </summary>
    Public Sub GetSaveData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData() As AS_Panel.AS_SaveData)

        dataIndex += 1
        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = CSng(_Ebene.Position.X)
        pData(dataIndex).Y1 = CSng(_Ebene.Position.Y)
        pData(dataIndex).Z1 = CSng(_Ebene.Vektor.X)
        pData(dataIndex).X2 = CSng(_Ebene.Vektor.Y)
        pData(dataIndex).Z2 = CSng(_Ebene.Neigung)
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                pData(dataIndex).Sicht = 0
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                pData(dataIndex).Sicht = 1
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich
                pData(dataIndex).Sicht = 2
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
                pData(dataIndex).Sicht = 3
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                pData(dataIndex).Sicht = 4
        End Select
        pData(dataIndex).Farb = _Priority

        dataIndex += 1
        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = CSng(_Position.X)
        pData(dataIndex).Y1 = CSng(_Position.Y)
        pData(dataIndex).Z1 = CSng(_DN)
        pData(dataIndex).X2 = CSng(_Neigung)
        pData(dataIndex).Y2 = CSng(_WinkelVektor.X)
        pData(dataIndex).Z2 = CSng(_WinkelVektor.Y)
        pData(dataIndex).Wnkl = CSng(_Tiefe)
        If _IsDrillThrough Then
            pData(dataIndex).Sicht = 1
        Else
            pData(dataIndex).Sicht = 0
        End If
    End Sub

    ''' <summary>
    ''' Applies new = offset + old * factor, where a factor of -1 mirrors an axis. For example, pX
    ''' 100, pFaktorX -1 and X 20 give 80. When exactly one factor is negative, the product is below
    ''' zero and the geometry is mirrored.
    ''' </summary>
    Public Sub Move(ByVal pX As Double, ByVal pFaktorX As Double, ByVal pY As Double, ByVal pFaktorY As Double)
        Select Case _Ebene.Typ
            ' On side planes the plane itself is moved. Only the hole's local X is mirrored, and
            ' its Y (height on the side face) is kept.
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                _Ebene.Move(pX, pFaktorX, pY, pFaktorY)
                If pFaktorX * pFaktorY < 0 Then
                    'neg.
                    _Position.X = -_Position.X
                End If

            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                ' Top-view coordinates are offset and scaled directly.
                _Position.X = pX + _Position.X * pFaktorX
                _Position.Y = pY + _Position.Y * pFaktorY
                ' The direction vector is scaled by the same factors and then passed through
                ' Mathe.VektorLaengs2d. It is replaced only when that call returns True, otherwise
                ' the old vector stays.
                Dim posX As Double = _WinkelVektor.X * pFaktorX
                Dim posY As Double = _WinkelVektor.Y * pFaktorY
                Dim newX As Double
                Dim newY As Double
                If Mathe.VektorLaengs2d(0, 0, posX, posY, newX, newY) Then
                    _WinkelVektor = New AS_Vector2d(newX, newY)
                End If
                ' A single mirrored axis reverses the tilt, so an inclination of 60 becomes 120.
                If pFaktorX * pFaktorY < 0 Then
                    'neg.
                    _Neigung = 180 - _Neigung
                End If
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                _Position.X = pX + _Position.X * pFaktorX
                ' On the underside the Y offset is negated, because this view's Y runs opposite to
                ' the top view.
                _Position.Y = -pY + _Position.Y * pFaktorY
                Dim posX As Double = _WinkelVektor.X * pFaktorX
                Dim posY As Double = _WinkelVektor.Y * pFaktorY
                Dim newX As Double
                Dim newY As Double
                If Mathe.VektorLaengs2d(0, 0, posX, posY, newX, newY) Then
                    _WinkelVektor = New AS_Vector2d(newX, newY)
                End If
                If pFaktorX * pFaktorY < 0 Then
                    'neg.
                    _Neigung = 180 - _Neigung
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Appends 3 + _FacesCount + 1 records after pDataIndex: an axis line (LineType 10), two cross
    ''' lines (11 and 12), then one edge per outline point plus a closing repeat. With 8 faces that
    ''' is 12 records, and pData must have room for them. Each record holds a top point and a bottom
    ''' point placed depth along -VektorZ.
    ''' </summary>
    Public Sub GetFaces(ByRef pDataIndex As Integer, ByVal pTypeNr As Integer, ByVal pIndex As Integer, _
                        ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, _
                        ByVal pPlattenStaerke As Double, ByRef pData() As AS_Panel.AS_ExportBisetVertex3d, _
                        ByVal pIsEnabled As Boolean)

        Dim pTiefe As Double = _Tiefe
        ' Through holes on top or bottom planes use the panel thickness as depth. Side-plane holes
        ' keep their own _Tiefe.
        Dim pIsHalf As Boolean = _IsDrillThrough AndAlso Not _Ebene.IsSeitlich
        If pIsHalf Then
            pTiefe = pPlattenStaerke
        End If
        'Koordinatnsystem für Bohrung
        Dim pBohrungsKoordinaten As New AS_CoordinatenSystem(_WinkelVektor, _Neigung)
        Dim pTransformationsKoordinaten As New AS_CoordinatenSystem(pKoordinaten)
        ' The combined frame supplies Origin and axes VektorX/Y/Z. A local point (x, y) maps to
        ' Origin + x*VektorX + y*VektorY.
        Dim pCoordinaten As AS_CoordinatenSystem = pTransformationsKoordinaten.TransformTo(pBohrungsKoordinaten)
        pDataIndex += 1
        pData(pDataIndex).Color = pTypeNr
        pData(pDataIndex).Kenn = pIndex
        pData(pDataIndex).LineType = 10
        pData(pDataIndex).IsEnabled = pIsEnabled
        pData(pDataIndex).X = CSng(pCoordinaten.Origin.X)
        pData(pDataIndex).Y = CSng(pCoordinaten.Origin.Y)
        pData(pDataIndex).Z = CSng(pCoordinaten.Origin.Z)
        ' Axis line from the hole's top center down to depth pTiefe.
        pData(pDataIndex).UntenX = CSng(pData(pDataIndex).X + -pTiefe * pCoordinaten.VektorZ.X)
        pData(pDataIndex).UntenY = CSng(pData(pDataIndex).Y + -pTiefe * pCoordinaten.VektorZ.Y)
        pData(pDataIndex).UntenZ = CSng(pData(pDataIndex).Z + -pTiefe * pCoordinaten.VektorZ.Z)
        Dim pX As Double
        Dim pY As Double
        Dim i As Integer
        pDataIndex += 1
        pData(pDataIndex).Color = pTypeNr
        pData(pDataIndex).Kenn = pIndex
        pData(pDataIndex).LineType = 11
        pData(pDataIndex).IsEnabled = pIsEnabled
        ' Cross line across the top center along local X, from +BohrungslineLaenge/2 to
        ' -BohrungslineLaenge/2.
        pX = AS_Static.BohrungslineLaenge / 2
        pY = 0
        pData(pDataIndex).X = CSng(pCoordinaten.Origin.X + pX * pCoordinaten.VektorX.X + pY * pCoordinaten.VektorY.X)
        pData(pDataIndex).Y = CSng(pCoordinaten.Origin.Y + pX * pCoordinaten.VektorX.Y + pY * pCoordinaten.VektorY.Y)
        pData(pDataIndex).Z = CSng(pCoordinaten.Origin.Z + pX * pCoordinaten.VektorX.Z + pY * pCoordinaten.VektorY.Z)
        pX = -AS_Static.BohrungslineLaenge / 2
        pY = 0
        pData(pDataIndex).UntenX = CSng(pCoordinaten.Origin.X + pX * pCoordinaten.VektorX.X + pY * pCoordinaten.VektorY.X)
        pData(pDataIndex).UntenY = CSng(pCoordinaten.Origin.Y + pX * pCoordinaten.VektorX.Y + pY * pCoordinaten.VektorY.Y)
        pData(pDataIndex).UntenZ = CSng(pCoordinaten.Origin.Z + pX * pCoordinaten.VektorX.Z + pY * pCoordinaten.VektorY.Z)
        pDataIndex += 1
        pData(pDataIndex).Color = pTypeNr
        pData(pDataIndex).Kenn = pIndex
        pData(pDataIndex).LineType = 12
        pData(pDataIndex).IsEnabled = pIsEnabled
        ' Second cross line, along local Y.
        pX = 0
        pY = AS_Static.BohrungslineLaenge / 2
        pData(pDataIndex).X = CSng(pCoordinaten.Origin.X + pX * pCoordinaten.VektorX.X + pY * pCoordinaten.VektorY.X)
        pData(pDataIndex).Y = CSng(pCoordinaten.Origin.Y + pX * pCoordinaten.VektorX.Y + pY * pCoordinaten.VektorY.Y)
        pData(pDataIndex).Z = CSng(pCoordinaten.Origin.Z + pX * pCoordinaten.VektorX.Z + pY * pCoordinaten.VektorY.Z)
        pX = 0
        pY = -AS_Static.BohrungslineLaenge / 2
        pData(pDataIndex).UntenX = CSng(pCoordinaten.Origin.X + pX * pCoordinaten.VektorX.X + pY * pCoordinaten.VektorY.X)
        pData(pDataIndex).UntenY = CSng(pCoordinaten.Origin.Y + pX * pCoordinaten.VektorX.Y + pY * pCoordinaten.VektorY.Y)
        pData(pDataIndex).UntenZ = CSng(pCoordinaten.Origin.Z + pX * pCoordinaten.VektorX.Z + pY * pCoordinaten.VektorY.Z)
        ' Runs to _FacesCount inclusive, and the last pass reuses point 0 so the outline closes.
        For i = 0 To _FacesCount
            If i = _FacesCount Then
                pX = _CirclePoints(0, 0)
                pY = _CirclePoints(0, 1)
            Else
                pX = _CirclePoints(i, 0)
                pY = _CirclePoints(i, 1)
            End If
            pDataIndex += 1
            pData(pDataIndex).Color = pTypeNr
            pData(pDataIndex).Kenn = pIndex
            pData(pDataIndex).LineType = 0
            pData(pDataIndex).IsEnabled = pIsEnabled
            pData(pDataIndex).X = CSng(pCoordinaten.Origin.X + pX * pCoordinaten.VektorX.X + pY * pCoordinaten.VektorY.X)
            pData(pDataIndex).Y = CSng(pCoordinaten.Origin.Y + pX * pCoordinaten.VektorX.Y + pY * pCoordinaten.VektorY.Y)
            pData(pDataIndex).Z = CSng(pCoordinaten.Origin.Z + pX * pCoordinaten.VektorX.Z + pY * pCoordinaten.VektorY.Z)
            ' Each edge record pairs an outline point with the point straight below it at depth
            ' pTiefe.
            pData(pDataIndex).UntenX = CSng(pData(pDataIndex).X + -pTiefe * pCoordinaten.VektorZ.X)
            pData(pDataIndex).UntenY = CSng(pData(pDataIndex).Y + -pTiefe * pCoordinaten.VektorZ.Y)
            pData(pDataIndex).UntenZ = CSng(pData(pDataIndex).Z + -pTiefe * pCoordinaten.VektorZ.Z)
        Next


    End Sub

    ''' <summary>
    ''' Returns the top cap at index 0, the bottom cap at index 1, then one side quad per outline
    ''' segment. With 8 segments that makes 10 faces. Depth follows the same through-hole rule as
    ''' GetFaces.
    ''' </summary>
    Public Function GetFaces3d(ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pPlattenStaerke As Double) As ArrayList
        'liefert die Seiten des Bohrungszylinders
        Dim pList As New ArrayList
        ' Holds the previous iteration's bottom point, while pXU2..pZU2 hold its top point. This
        ' naming looks swapped, but the vertex order below depends on it.
        Dim pX2 As Double = 0
        Dim pY2 As Double = 0
        Dim pZ2 As Double = 0
        Dim pXU2 As Double = 0
        Dim pYU2 As Double = 0
        Dim pZU2 As Double = 0
        Dim pX As Double = 0
        Dim pY As Double = 0
        Dim pZ As Double = 0
        Dim pXU As Double = 0
        Dim pYU As Double = 0
        Dim pZU As Double = 0
        Dim pTiefe As Double = _Tiefe
        Dim pIsHalf As Boolean = _IsDrillThrough AndAlso Not _Ebene.IsSeitlich
        If pIsHalf Then
            pTiefe = pPlattenStaerke
        End If

        'Koordinatnsystem für Bohrung
        Dim pBohrungsKoordinaten As New AS_CoordinatenSystem(_WinkelVektor, _Neigung)

        Dim pTransformationsKoordinaten As New AS_CoordinatenSystem(pKoordinaten)
        Dim pCoordinaten As AS_CoordinatenSystem = pTransformationsKoordinaten.TransformTo(pBohrungsKoordinaten)
        ' The caps use opposite normals, +VektorZ for the top and -VektorZ for the bottom, and
        ' face indices 0 and 1.
        Dim pFaceOben As New AS_Face_vi(New AS_Vector3d(pCoordinaten.VektorZ.X, pCoordinaten.VektorZ.Y, pCoordinaten.VektorZ.Z), AS_Face_vi.Typ.Clip, 0)
        Dim pFaceUnten As New AS_Face_vi(New AS_Vector3d(-pCoordinaten.VektorZ.X, -pCoordinaten.VektorZ.Y, -pCoordinaten.VektorZ.Z), AS_Face_vi.Typ.Clip, 1)
        Dim pX3 As Double
        Dim pY3 As Double
        ' Side faces are numbered from 2, after the two caps.
        Dim pFaceIndex As Integer = 1
        For i As Integer = 0 To _FacesCount
            If i = _FacesCount Then
                pX3 = _CirclePoints(0, 0)
                pY3 = _CirclePoints(0, 1)
            Else
                pX3 = _CirclePoints(i, 0)
                pY3 = _CirclePoints(i, 1)
            End If
            pX = pCoordinaten.Origin.X + pX3 * pCoordinaten.VektorX.X + pY3 * pCoordinaten.VektorY.X
            pY = pCoordinaten.Origin.Y + pX3 * pCoordinaten.VektorX.Y + pY3 * pCoordinaten.VektorY.Y
            pZ = pCoordinaten.Origin.Z + pX3 * pCoordinaten.VektorX.Z + pY3 * pCoordinaten.VektorY.Z
            pXU = pX + -pTiefe * pCoordinaten.VektorZ.X
            pYU = pY + -pTiefe * pCoordinaten.VektorZ.Y
            pZU = pZ + -pTiefe * pCoordinaten.VektorZ.Z

            ' Caps receive only the _FacesCount distinct points. The closing pass at i =
            ' _FacesCount is used only for the last side quad.
            If i < _FacesCount Then
                pFaceOben.Add(pX, pY, pZ)
                pFaceUnten.Add(pXU, pYU, pZU)
            End If
            ' From the second pass on, a quad is built from the current top, current bottom,
            ' previous bottom and previous top, which walks its perimeter in order.
            If i > 0 Then
                pFaceIndex += 1
                Dim pFace As New AS_Face_vi(New AS_Vector3d(pCoordinaten.VektorZ.X, pCoordinaten.VektorZ.Y, pCoordinaten.VektorZ.Z), AS_Face_vi.Typ.Clip, pFaceIndex)

                pFace.Add(pX, pY, pZ)
                pFace.Add(pXU, pYU, pZU)
                pFace.Add(pX2, pY2, pZ2)
                pFace.Add(pXU2, pYU2, pZU2)
                pFace.UpdateOrigVektor()
                pList.Add(pFace)
            End If

            ' Stores this pass's points for the next quad.
            pXU2 = pX
            pYU2 = pY
            pZU2 = pZ
            pX2 = pXU
            pY2 = pYU
            pZ2 = pZU
        Next
        ' Inserting the bottom cap first and then the top cap leaves the top at index 0 and the
        ' bottom at index 1.
        pList.Insert(0, pFaceUnten)
        pList.Insert(0, pFaceOben)
        Return pList
    End Function

    ''' <summary>
    ''' Rotates the hole about the origin by the direction (pVektorX, pVektorY). Side planes
    ''' delegate to the plane and leave the hole's local values alone.
    ''' </summary>
    Public Sub Rotate(ByVal pVektorX As Double, ByVal pVektorY As Double)
        Dim pNewX As Double = 0
        Dim pNewY As Double = 0
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                _Ebene.Rotate(pVektorX, pVektorY)
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                ' The two calls pass (pVektorX, pVektorY) and its perpendicular (-pVektorY,
                ' pVektorX) as axes, giving the new X and Y. The position and the direction vector
                ' are treated the same way.
                pNewX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _Position.X, _Position.Y)
                pNewY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _Position.X, _Position.Y)
                _Position.X = pNewX
                _Position.Y = pNewY
                pNewX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _WinkelVektor.X, _WinkelVektor.Y)
                pNewY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _WinkelVektor.X, _WinkelVektor.Y)
                _WinkelVektor = New AS_Vector2d(pNewX, pNewY)
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                ' Y is negated before and after the rotation, so the underside is rotated in
                ' top-view orientation and then mirrored back.
                pNewX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _Position.X, -_Position.Y)
                pNewY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _Position.X, -_Position.Y)
                _Position.X = pNewX
                _Position.Y = -pNewY
                pNewX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _WinkelVektor.X, -_WinkelVektor.Y)
                pNewY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _WinkelVektor.X, -_WinkelVektor.Y)
                _WinkelVektor = New AS_Vector2d(pNewX, -pNewY)
        End Select
    End Sub

    ''' <summary>
    ''' Sets the hole's height on a side face: -OffsetZ for Seitlich, 0 for SeitlichMitte, +OffsetZ
    ''' for SeitlichUnten. For example, OffsetZ 9 gives -9, 0 or 9. Top and bottom holes are left
    ''' unchanged.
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
    ''' The plane converts the hole's local Y into a Z offset.
    ''' </summary>
    Public Function GetOffsetZ() As Double
        Return _Ebene.GetOffsetZ(_Position.Y)
    End Function

End Class
