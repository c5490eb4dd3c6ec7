''' <summary>
''' Models one rectangular cut on a panel face: the plane it lies on (Ebene), a start position, a
''' direction vector, length, width, depth, tilt and a width correction. The save-data constructor,
''' GetSaveData and GetData all use the same pair of flat records, the first for the plane and tilt
''' and the second for the cut itself, so their field layout and order must stay in step. Move and
''' Rotate hand side-plane cuts to the plane's own Move/Rotate; for top and bottom planes they
''' change the position and vector directly. GetFaces, GetFaces3d and GetKnots build a local
''' coordinate system from WinkelVektor and Neigung and map it into the panel's system. From it they
''' produce outline points, clip faces or four corner knots.
''' </summary>
Public Class AS_RechteckTasche

    ''' <summary>
    ''' GetFalzType returns only TascheOben, TascheSeite, FalzStirnOben, FalzOben, FalzStirnUnten
    ''' and FalzUnten; the remaining members are not produced by this class.
    ''' </summary>
    Enum AS_FalzTyp
        TascheOben
        TascheSeite
        TascheObenSchlichten
        TascheSeiteSchlichten
        FalzStirnOben
        FalzStirnUnten
        FalzOben
        FalzUnten
        FalzStirnObenSchlichten
        FalzStirnUntenSchlichten
        FalzObenSchlichten
        FalzUntenSchlichten
        PostT
        PostQ1
        PostQ2
        PostV
        PostB
        PostH1
        PostH2
        PostKR
    End Enum

    ''' <summary>
    ''' Stored as 0, 1 and 2 in both record formats. In GetFaces and GetFaces3d, Middle centres the
    ''' width on the path, Right spans 0 to -Breite and Left spans Breite to 0.
    ''' </summary>
    Enum AS_Korrektur
        Middle
        Right
        Left
    End Enum

    Private _Priority As Integer = 0
    Property IsZapfenFalz As Boolean = False
    Property FalzTyp As AS_FalzTyp = AS_FalzTyp.TascheOben

    ''' <summary>
    ''' Written to the Farb / farb_sp field of the plane record and passed on unchanged by
    ''' ClonePolyTasche.
    ''' </summary>
    Property Priority As Integer
        Get
            Return _Priority
        End Get
        Set(ByVal value As Integer)
            _Priority = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to Middle (enum value 0), which is what the save-data constructor leaves in place
    ''' for an unknown code.
    ''' </summary>
    Property Korrektur As AS_Korrektur
    ''' <summary>
    ''' When set on a plane that is not a side plane, GetFaces and GetFaces3d cut through the full
    ''' plate thickness instead of Tiefe.
    ''' </summary>
    Property IsMillThrough As Boolean
    Property Index As Integer = 0

    ''' <summary>
    ''' Start point in the plane's 2D system. On side planes its Y is the depth offset that
    ''' SetOffsetZ writes and GetFalzType tests.
    ''' </summary>
    Property Position As AS_Point2d
    ''' <summary>
    ''' Direction of the cut's length axis. Together with Neigung it defines the local system in
    ''' which corners are computed, with length along X and width along Y.
    ''' </summary>
    Property WinkelVektor As AS_Vector2d
    Property Laenge As Double
    Property Breite As Double
    Property Tiefe As Double
    ''' <summary>
    ''' Tilt of the cut. The constructor falls back to 90, and the face builders lengthen the depth
    ''' only when the value exceeds 90.
    ''' </summary>
    Property Neigung As Double
    Property Ebene As AS_PlattenEbene

    ''' <summary>
    ''' Copies every value as given except the tilt, which is normalised first.
    ''' </summary>
    Public Sub New(ByVal pStartPoint As AS_Point2d, pWinkelVektor As AS_Vector2d, pLaenge As Double, pBreite As Double, pTiefe As Double, pNeigung As Double, pIsMillThrough As Boolean, pEbene As AS_PlattenEbene, pKorrektur As AS_Korrektur, pPriority As Integer)
        Position = pStartPoint
        WinkelVektor = pWinkelVektor
        Tiefe = pTiefe
        IsMillThrough = pIsMillThrough
        ' A tilt within ParallelToleranz of 0 or 180 is replaced by 90. For example, 0 or 179.9999
        ' become 90, while 45 stays 45.
        If pNeigung > 180 - AS_Static.ParallelToleranz Or pNeigung < 0 + AS_Static.ParallelToleranz Then
            Neigung = 90
        Else
            Neigung = pNeigung
        End If
        Ebene = pEbene
        Laenge = pLaenge
        Breite = pBreite
        Priority = pPriority
        Korrektur = pKorrektur
    End Sub

    ''' <summary>
    ''' Reads two consecutive records starting at dataIndex. On return dataIndex points at the
    ''' second one, the last record consumed, matching GetSaveData's pre-increment convention.
    ''' </summary>
    Public Sub New(ByRef dataIndex As Integer, ByRef pData() As AS_Panel.AS_SaveData)
        Dim lEbenenTyp As AS_PlattenEbene.AS_EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonOben
        ' Sicht codes 0 to 4 select the plane type; any other code keeps the VonOben default.
        Select Case pData(dataIndex).Sicht
            Case 0
                lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonOben
            Case 1
                lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonUnten
            Case 2
                lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.Seitlich
            Case 3
                lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
            Case 4
                lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
        End Select
        ' First record layout: X1/Y1 are the plane position, Z1/X2 the plane vector, Z2 the plane
        ' tilt, Wnkl this cut's own Neigung and Farb the priority. Neigung is taken as stored,
        ' without the 0/180 normalisation of the other constructor.
        Ebene = New AS_PlattenEbene(lEbenenTyp, New AS_Point2d(pData(dataIndex).X1, pData(dataIndex).Y1), New AS_Vector2d(pData(dataIndex).Z1, pData(dataIndex).X2), pData(dataIndex).Z2)
        Neigung = pData(dataIndex).Wnkl
        Priority = pData(dataIndex).Farb
        dataIndex += 1

        ' Second record layout: X1/Y1 are the start point, Z1 the length, X2 the width, Y2/Z2 the
        ' direction vector and Wnkl the depth.
        Position = New AS_Point2d(pData(dataIndex).X1, pData(dataIndex).Y1)
        Laenge = pData(dataIndex).Z1
        Breite = pData(dataIndex).X2
        WinkelVektor = New AS_Vector2d(pData(dataIndex).Y2, pData(dataIndex).Z2)
        Tiefe = pData(dataIndex).Wnkl
        ' Sicht 1 means mill-through; every other value means not.
        If pData(dataIndex).Sicht = 1 Then
            IsMillThrough = True
        Else
            IsMillThrough = False
        End If
        ' An unknown Farb code leaves Korrektur at its default, Middle.
        Select Case pData(dataIndex).Farb
            Case 0
                Korrektur = AS_Korrektur.Middle
            Case 1
                Korrektur = AS_Korrektur.Right
            Case 2
                Korrektur = AS_Korrektur.Left
        End Select

    End Sub

    ''' <summary>
    ''' Appends the same two records as GetSaveData, but in export field names. dataIndex is
    ''' advanced before each write, so the caller's array needs two free slots after the current
    ''' index.
    ''' </summary>
    Public Sub GetData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData() As AS_Panel.AS_ExportData)

        dataIndex += 1
        pData(dataIndex).kenn_sp = typeNr
        ' Plane record: w1/h1 take the plane position, t1/w2 the plane vector, t2 the plane tilt
        ' and wnkl the cut tilt. h2_sp is not written here.
        pData(dataIndex).w1_sp = Ebene.Position.X  'Pos
        pData(dataIndex).h1_sp = Ebene.Position.Y  'Pos
        pData(dataIndex).t1_sp = Ebene.Vektor.X
        pData(dataIndex).w2_sp = Ebene.Vektor.Y
        pData(dataIndex).t2_sp = Ebene.Neigung
        pData(dataIndex).wnkl_sp = Neigung         'Winkel
        ' Plane type codes 0 to 4 mirror the Sicht mapping of the save-data constructor.
        Select Case Ebene.Typ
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
        pData(dataIndex).farb_sp = Priority        'Prioritdt
        ' Cut record: w1/h1 take the start point, t1 the length, w2 the width, h2/t2 the direction
        ' vector and wnkl the depth.
        dataIndex += 1         '    Werkzeug  X,YAnfang,Laenge,Breite, Tiefe,Winkel
        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = Position.X      'Pos
        pData(dataIndex).h1_sp = Position.Y      'Pos
        pData(dataIndex).t1_sp = Laenge
        pData(dataIndex).w2_sp = Breite
        pData(dataIndex).h2_sp = WinkelVektor.X  'Winkelvektor
        pData(dataIndex).t2_sp = WinkelVektor.Y  'Winkelvektor
        pData(dataIndex).wnkl_sp = Tiefe
        ' sicht_sp carries the mill-through flag and farb_sp the Korrektur code 0/1/2, the reverse
        ' of the constructor's decoding.
        If IsMillThrough Then
            pData(dataIndex).sicht_sp = 1
        Else
            pData(dataIndex).sicht_sp = 0
        End If
        Select Case Korrektur
            Case AS_Korrektur.Middle
                pData(dataIndex).farb_sp = 0
            Case AS_Korrektur.Right
                pData(dataIndex).farb_sp = 1
            Case AS_Korrektur.Left
                pData(dataIndex).farb_sp = 2
        End Select
    End Sub

    ''' <summary>
    ''' Writes exactly what the save-data constructor reads back, two records with the same field
    ''' meanings. Any layout change must be made in both places.
    ''' </summary>
    Public Sub GetSaveData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData() As AS_Panel.AS_SaveData)

        dataIndex += 1
        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = Ebene.Position.X     'Pos
        pData(dataIndex).Y1 = Ebene.Position.Y     'Pos
        pData(dataIndex).Z1 = Ebene.Vektor.X
        pData(dataIndex).X2 = Ebene.Vektor.Y
        pData(dataIndex).Z2 = Ebene.Neigung
        pData(dataIndex).Wnkl = Neigung         'Winkel
        Select Case Ebene.Typ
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
        pData(dataIndex).Farb = Priority           'Prioritdt
        ' The second record starts here; Sicht and Farb are reused for the mill-through flag and
        ' the Korrektur code.
        dataIndex += 1         '    Werkzeug  X,YAnfang,Laenge,Breite, Tiefe,Winkel
        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = Position.X      'Pos
        pData(dataIndex).Y1 = Position.Y      'Pos
        pData(dataIndex).Z1 = Laenge
        pData(dataIndex).X2 = Breite
        pData(dataIndex).Y2 = WinkelVektor.X  'Winkelvektor
        pData(dataIndex).Z2 = WinkelVektor.Y  'Winkelvektor
        pData(dataIndex).Wnkl = Tiefe

        If IsMillThrough Then
            pData(dataIndex).Sicht = 1
        Else
            pData(dataIndex).Sicht = 0
        End If
        Select Case Korrektur
            Case AS_Korrektur.Middle
                pData(dataIndex).Farb = 0
            Case AS_Korrektur.Right
                pData(dataIndex).Farb = 1
            Case AS_Korrektur.Left
                pData(dataIndex).Farb = 2
        End Select
    End Sub


    ''' <summary>
    ''' Offsets each coordinate by pX/pY and scales it by pFaktorX/pFaktorY. A negative product of
    ''' the two factors means exactly one axis is mirrored.
    ''' </summary>
    Public Sub Move(pX As Double, pFaktorX As Double, pY As Double, pFaktorY As Double)
        Dim lVektorLaengs As Double
        Dim lVektorQuer As Double
        Dim lVektorX As Double
        Dim lVektorY As Double

        Select Case Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                ' Side-plane cuts move with their plane. Only a one-axis mirror touches the cut
                ' itself, by negating its X position and the X of its direction vector.
                Ebene.Move(pX, pFaktorX, pY, pFaktorY)
                If pFaktorX * pFaktorY < 0 Then
                    _Position.X = -_Position.X
                    WinkelVektor = New AS_Vector2d(-WinkelVektor.X, WinkelVektor.Y)
                End If
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                ' For a top plane, the new coordinate is offset plus old coordinate times factor;
                ' for example, X 30 with pX 100 and factor -1 becomes 70.
                _Position.X = pX + (_Position.X * pFaktorX)
                _Position.Y = pY + (_Position.Y * pFaktorY)
                lVektorX = WinkelVektor.X * pFaktorX
                lVektorY = WinkelVektor.Y * pFaktorY
                ' The scaled vector replaces WinkelVektor only when Mathe.VektorLaengs2d reports
                ' success; otherwise the old direction is kept.
                If Mathe.VektorLaengs2d(0, 0, lVektorX, lVektorY, lVektorLaengs, lVektorQuer) Then
                    WinkelVektor = New AS_Vector2d(lVektorLaengs, lVektorQuer)
                End If
                ' A one-axis mirror reflects the tilt about 90, so 60 becomes 120.
                If pFaktorX * pFaktorY < 0 Then
                    Neigung = 180 - Neigung
                End If
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                _Position.X = pX + (_Position.X * pFaktorX)
                ' The bottom plane applies the Y offset with the opposite sign, consistent with
                ' Rotate, which also works on negated Y for this plane type.
                _Position.Y = -pY + (_Position.Y * pFaktorY)
                lVektorX = WinkelVektor.X * pFaktorX
                lVektorY = WinkelVektor.Y * pFaktorY
                If Mathe.VektorLaengs2d(0, 0, lVektorX, lVektorY, lVektorLaengs, lVektorQuer) Then
                    WinkelVektor = New AS_Vector2d(lVektorLaengs, lVektorQuer)
                End If
                If pFaktorX * pFaktorY < 0 Then
                    Neigung = 180 - Neigung
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Appends five vertex records tracing the rectangle's outline, the fifth repeating the first
    ''' to close it. Each record carries the top point (local Z 0) and, in UntenX/Y/Z, the matching
    ''' point at the cut's depth, both mapped into the panel's coordinate system.
    ''' </summary>
    Public Sub GetFaces(ByRef pDataIndex As Integer, pTypeNr As Integer, pIndex As Integer, pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, pPlattenStaerke As Double, ByRef pData() As AS_Panel.AS_ExportBisetVertex3d, pIsEnabled As Boolean)
        Dim currCoordinaten As AS_CoordinatenSystem
        Dim exportCoordinaten As AS_CoordinatenSystem
        Dim faceCoordinaten As AS_CoordinatenSystem
        Dim pointX_Laengs As Object
        Dim pointY_Laengs As Object
        Dim pointZ As Object
        Dim taschentiefe As Double = Tiefe
        Dim tmpX_Laengs As Object
        Dim tmpPointX_Laengs As Double = 0
        Dim tmpPointY_Laengs As Double = 0
        Dim tmpPointZ As Double = 0
        Dim TascheBreiteHalbe As Double
        Dim TascheBreiteGanz As Double

        Dim retthis As Boolean

        ' Mill-through on a top or bottom plane replaces the depth with the plate thickness; side
        ' planes keep Tiefe.
        If _IsMillThrough Then
            retthis = Not _Ebene.IsSeitlich
        Else
            retthis = False
        End If
        If retthis Then
            taschentiefe = pPlattenStaerke
        End If

        ' Only a tilt above 90 (by at least the tolerance) lengthens the depth, dividing it by
        ' Mathe.Cos of the excess. A tilt of 120 divides by Mathe.Cos(30); tilts at or below 90
        ' leave it unchanged.
        retthis = _Neigung - 90 >= AS_Static.MatheParallelWinkelToleranz
        If retthis Then
            taschentiefe = taschentiefe / Mathe.Cos(_Neigung - 90)
        End If

        ' Width bounds in local Y. With Breite 20, Middle gives 10/-10, Right gives 0/-20 and Left
        ' gives 20/0.
        TascheBreiteHalbe = Breite / 2
        TascheBreiteGanz = -Breite / 2

        Select Case Korrektur
            Case (AS_Korrektur.Middle + 1)
                TascheBreiteHalbe = 0
                TascheBreiteGanz = -Breite

            Case (AS_Korrektur.Right + 1)
                TascheBreiteHalbe = Breite
                TascheBreiteGanz = 0
        End Select


        Dim tmpPosX1 As Double = 0
        Dim tmpPosX2 As Double = 0

        tmpX_Laengs = _Laenge
        ' A length at or below IdentischToleranz writes nothing and leaves pDataIndex unchanged.
        retthis = tmpX_Laengs > AS_Static.IdentischToleranz
        If retthis Then

            ' The cut's own system, built from direction and tilt, is expressed in the panel's
            ' coordinate system so the local corners can be mapped with Origin plus X·VektorX plus
            ' Y·VektorY plus Z·VektorZ.
            exportCoordinaten = New AS_CoordinatenSystem(_WinkelVektor, _Neigung)
            currCoordinaten = New AS_CoordinatenSystem(pKoordinaten)
            faceCoordinaten = currCoordinaten.TransformTo(exportCoordinaten)

            Dim pCreatefaces As Integer = 0
            Dim hlpCreatefacesMax As Integer = 4

            ' Iterations 0 to 4 visit the corners in order, and corner 4 equals corner 0. With
            ' Laenge 100 and a centred width of 20 the points are (-50,10), (50,10), (50,-10),
            ' (-50,-10), (-50,10).
            While pCreatefaces <= hlpCreatefacesMax
                Select Case pCreatefaces
                    Case 0, 4
                        tmpPosX1 = -tmpX_Laengs / 2
                        tmpPosX2 = TascheBreiteHalbe

                    Case 1
                        tmpPosX1 = tmpX_Laengs / 2
                        tmpPosX2 = TascheBreiteHalbe

                    Case 2
                        tmpPosX1 = tmpX_Laengs / 2
                        tmpPosX2 = TascheBreiteGanz

                    Case 3
                        tmpPosX1 = -tmpX_Laengs / 2
                        tmpPosX2 = TascheBreiteGanz

                End Select

                pointX_Laengs = tmpPosX1
                pointY_Laengs = tmpPosX2
                pointZ = 0
                tmpPointX_Laengs = tmpPosX1
                tmpPointY_Laengs = tmpPosX2
                ' The lower point shares X and Y with the top point and differs only in local Z,
                ' which is minus the depth.
                tmpPointZ = -taschentiefe

                ' Pre-increment: the caller's array needs five free slots after the current index.
                pDataIndex += 1
                pData(pDataIndex).Color = pTypeNr
                pData(pDataIndex).Kenn = pIndex
                pData(pDataIndex).IsEnabled = pIsEnabled
                pData(pDataIndex).X = faceCoordinaten.Origin.X + pointX_Laengs * faceCoordinaten.VektorX.X + pointY_Laengs * faceCoordinaten.VektorY.X + pointZ * faceCoordinaten.VektorZ.X
                pData(pDataIndex).Y = faceCoordinaten.Origin.Y + pointX_Laengs * faceCoordinaten.VektorX.Y + pointY_Laengs * faceCoordinaten.VektorY.Y + pointZ * faceCoordinaten.VektorZ.Y
                pData(pDataIndex).Z = faceCoordinaten.Origin.Z + pointX_Laengs * faceCoordinaten.VektorX.Z + pointY_Laengs * faceCoordinaten.VektorY.Z + pointZ * faceCoordinaten.VektorZ.Z
                pData(pDataIndex).UntenX = faceCoordinaten.Origin.X + tmpPointX_Laengs * faceCoordinaten.VektorX.X + tmpPointY_Laengs * faceCoordinaten.VektorY.X + tmpPointZ * faceCoordinaten.VektorZ.X
                pData(pDataIndex).UntenY = faceCoordinaten.Origin.Y + tmpPointX_Laengs * faceCoordinaten.VektorX.Y + tmpPointY_Laengs * faceCoordinaten.VektorY.Y + tmpPointZ * faceCoordinaten.VektorZ.Y
                pData(pDataIndex).UntenZ = faceCoordinaten.Origin.Z + tmpPointX_Laengs * faceCoordinaten.VektorX.Z + tmpPointY_Laengs * faceCoordinaten.VektorY.Z + tmpPointZ * faceCoordinaten.VektorZ.Z

                pCreatefaces += 1
            End While

        End If
    End Sub

    ''' <summary>
    ''' Builds the cut as clip faces: the top face, the bottom face and four side faces, returned in
    ''' that order. Depth and width follow the same rules as GetFaces. The list is empty when the
    ''' length is at or below IdentischToleranz.
    ''' </summary>
    Public Function GetFaces3d(pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, pPlattenStaerke As Double) As ArrayList
        Dim riface As ArrayList = New ArrayList()
        Dim currCoordinaten As AS_CoordinatenSystem
        Dim exportCoordinaten As AS_CoordinatenSystem
        Dim faceCoordinaten As AS_CoordinatenSystem
        Dim pointX_Laengs As Object
        Dim pointY_Laengs As Object
        Dim pointZ As Object
        Dim taschentiefe As Double = Tiefe
        Dim tmpX_Laengs As Object
        Dim untenX_Laengs As Double = 0
        Dim untenY_Laengs As Double = 0
        Dim untenZ As Double = 0
        Dim tmpPointX_Laengs As Double = 0
        Dim tmpPointY_Laengs As Double = 0
        Dim tmpPointZ As Double = 0
        Dim tmpPointX_LaengsUnten As Double = 0
        Dim tmpPointY_LaengsUnten As Double = 0
        Dim tmpPointZ_LaengsUnten As Double = 0
        Dim tmpPrevPointX_Laengs As Double = 0
        Dim tmpPrevPointY_Laengs As Double = 0
        Dim tmpPrevPointZ As Double = 0
        Dim tmpPrevPointX_LaengsUnten As Double = 0
        Dim tmpPrevPointY_LaengsUnten As Double = 0
        Dim tmpPrevPointZ_LaengsUnten As Double = 0
        Dim TascheBreiteHalbe As Double
        Dim TascheBreiteGanz As Double

        Dim retthis As Boolean

        If _IsMillThrough Then
            retthis = Not _Ebene.IsSeitlich
        Else
            retthis = False
        End If
        If retthis Then
            taschentiefe = pPlattenStaerke
        End If

        retthis = _Neigung - 90 >= AS_Static.MatheParallelWinkelToleranz
        If retthis Then
            taschentiefe = taschentiefe / Mathe.Cos(_Neigung - 90)
        End If

        TascheBreiteHalbe = Breite / 2
        TascheBreiteGanz = -Breite / 2

        Select Case Korrektur
            Case (AS_Korrektur.Middle + 1)
                TascheBreiteHalbe = 0
                TascheBreiteGanz = -Breite

            Case (AS_Korrektur.Right + 1)
                TascheBreiteHalbe = Breite
                TascheBreiteGanz = 0
        End Select


        Dim tmpPosX1 As Double = 0
        Dim tmpPosX2 As Double = 0

        Dim vi_hauptvertex As AS_Face_vi

        tmpX_Laengs = _Laenge
        retthis = tmpX_Laengs > AS_Static.IdentischToleranz
        If retthis Then

            Dim vi_zieloberseite As AS_Face_vi
            Dim vi_zielrueckseite As AS_Face_vi

            exportCoordinaten = New AS_CoordinatenSystem(_WinkelVektor, _Neigung)
            currCoordinaten = New AS_CoordinatenSystem(pKoordinaten)
            faceCoordinaten = currCoordinaten.TransformTo(exportCoordinaten)

            Dim pCreatefaces As Integer = 0
            Dim hlpCreatefacesMax As Integer = 4

            ' The top face uses the local +Z axis as its vector and index 0; the bottom face uses
            ' -Z and index 1.
            vi_zieloberseite = New AS_Face_vi(New AS_Vector3d(faceCoordinaten.VektorZ.X, faceCoordinaten.VektorZ.Y, faceCoordinaten.VektorZ.Z), AS_Face_vi.Typ.Clip, 0)
            vi_zielrueckseite = New AS_Face_vi(New AS_Vector3d(-faceCoordinaten.VektorZ.X, -faceCoordinaten.VektorZ.Y, -faceCoordinaten.VektorZ.Z), AS_Face_vi.Typ.Clip, 1)
            ' Starts at 1 and is incremented before each use, so the four side faces get indices 2
            ' to 5.
            Dim indexfor As Integer = 1
            While pCreatefaces <= hlpCreatefacesMax
                Select Case pCreatefaces
                    Case 0, 4
                        tmpPosX1 = -tmpX_Laengs / 2
                        tmpPosX2 = TascheBreiteHalbe
                    Case 1
                        tmpPosX1 = tmpX_Laengs / 2
                        tmpPosX2 = TascheBreiteHalbe
                    Case 2
                        tmpPosX1 = tmpX_Laengs / 2
                        tmpPosX2 = TascheBreiteGanz
                    Case 3
                        tmpPosX1 = -tmpX_Laengs / 2
                        tmpPosX2 = TascheBreiteGanz
                End Select

                pointX_Laengs = tmpPosX1
                pointY_Laengs = tmpPosX2
                pointZ = 0
                untenX_Laengs = tmpPosX1
                untenY_Laengs = tmpPosX2
                untenZ = -taschentiefe
                tmpPointX_Laengs = faceCoordinaten.Origin.X + pointX_Laengs * faceCoordinaten.VektorX.X + pointY_Laengs * faceCoordinaten.VektorY.X + pointZ * faceCoordinaten.VektorZ.X
                tmpPointY_Laengs = faceCoordinaten.Origin.Y + pointX_Laengs * faceCoordinaten.VektorX.Y + pointY_Laengs * faceCoordinaten.VektorY.Y + pointZ * faceCoordinaten.VektorZ.Y
                tmpPointZ = faceCoordinaten.Origin.Z + pointX_Laengs * faceCoordinaten.VektorX.Z + pointY_Laengs * faceCoordinaten.VektorY.Z + pointZ * faceCoordinaten.VektorZ.Z
                tmpPointX_LaengsUnten = faceCoordinaten.Origin.X + untenX_Laengs * faceCoordinaten.VektorX.X + untenY_Laengs * faceCoordinaten.VektorY.X + untenZ * faceCoordinaten.VektorZ.X
                tmpPointY_LaengsUnten = faceCoordinaten.Origin.Y + untenX_Laengs * faceCoordinaten.VektorX.Y + untenY_Laengs * faceCoordinaten.VektorY.Y + untenZ * faceCoordinaten.VektorZ.Y
                tmpPointZ_LaengsUnten = faceCoordinaten.Origin.Z + untenX_Laengs * faceCoordinaten.VektorX.Z + untenY_Laengs * faceCoordinaten.VektorY.Z + untenZ * faceCoordinaten.VektorZ.Z

                ' Only the first four corners go into the top and bottom faces; iteration 4
                ' repeats corner 0 and exists only to close the last side face.
                If pCreatefaces < 4 Then
                    vi_zieloberseite.Add(tmpPointX_Laengs, tmpPointY_Laengs, tmpPointZ)
                    vi_zielrueckseite.Add(tmpPointX_LaengsUnten, tmpPointY_LaengsUnten, tmpPointZ_LaengsUnten)
                End If
                ' From the second corner on, each side face joins the current top, the current
                ' bottom, the previous bottom and the previous top point, which is why the
                ' previous points are kept at the end of each iteration.
                If pCreatefaces > 0 Then
                    indexfor += 1
                    ' Side faces take the panel's Z axis as their vector rather than a vector
                    ' derived from the cut.
                    vi_hauptvertex = New AS_Face_vi(New AS_Vector3d(pKoordinaten.VektorZ_X, pKoordinaten.VektorZ_Y, pKoordinaten.VektorZ_Z), AS_Face_vi.Typ.Clip, indexfor)

                    vi_hauptvertex.Add(tmpPointX_Laengs, tmpPointY_Laengs, tmpPointZ)
                    vi_hauptvertex.Add(tmpPointX_LaengsUnten, tmpPointY_LaengsUnten, tmpPointZ_LaengsUnten)
                    vi_hauptvertex.Add(tmpPrevPointX_LaengsUnten, tmpPrevPointY_LaengsUnten, tmpPrevPointZ_LaengsUnten)
                    vi_hauptvertex.Add(tmpPrevPointX_Laengs, tmpPrevPointY_Laengs, tmpPrevPointZ)

                    vi_hauptvertex.UpdateOrigVektor()

                    riface.Add(vi_hauptvertex)
                End If

                ' Saves this corner's top and bottom points for the next side face.
                tmpPrevPointX_Laengs = tmpPointX_Laengs
                tmpPrevPointY_Laengs = tmpPointY_Laengs
                tmpPrevPointZ = tmpPointZ

                tmpPrevPointX_LaengsUnten = tmpPointX_LaengsUnten
                tmpPrevPointY_LaengsUnten = tmpPointY_LaengsUnten
                tmpPrevPointZ_LaengsUnten = tmpPointZ_LaengsUnten

                pCreatefaces += 1
            End While
            ' Inserting the bottom face and then the top face at position 0 puts them ahead of the
            ' four side faces.
            riface.Insert(0, vi_zielrueckseite)
            riface.Insert(0, vi_zieloberseite)

        End If


        Return riface
    End Function

    ''' <summary>
    ''' Rotates about the origin by the direction (pVektorX, pVektorY). Side-plane cuts delegate to
    ''' the plane, so their own position and vector stay unchanged.
    ''' </summary>
    Public Sub Rotate(pVektorX As Double, pVektorY As Double)
        Dim tmpX As Double = 0
        Dim tmpY As Double = 0
        Select Case Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                Ebene.Rotate(pVektorX, pVektorY)
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                ' Both new coordinates are computed from the original X and Y, using the row
                ' (pVektorX, pVektorY) and its perpendicular (-pVektorY, pVektorX). The
                ' temporaries keep the new X out of the Y calculation.
                tmpX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _Position.X, _Position.Y)
                tmpY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _Position.X, _Position.Y)
                _Position.X = tmpX
                _Position.Y = tmpY

                tmpX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _WinkelVektor.X, _WinkelVektor.Y)
                tmpY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _WinkelVektor.X, _WinkelVektor.Y)
                WinkelVektor = New AS_Vector2d(tmpX, tmpY)

            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                ' For a bottom plane, Y is negated before rotating and negated back afterwards, so
                ' the rotation is done in the mirrored frame.
                tmpX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _Position.X, -_Position.Y)
                tmpY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _Position.X, -_Position.Y)
                _Position.X = tmpX
                _Position.Y = -tmpY

                tmpX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _WinkelVektor.X, -_WinkelVektor.Y)
                tmpY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _WinkelVektor.X, -_WinkelVektor.Y)
                WinkelVektor = New AS_Vector2d(tmpX, -tmpY)
        End Select
    End Sub


    ''' <summary>
    ''' Writes four corner knots of the rectangle into the export plane and returns True. It returns
    ''' False and writes nothing when the length or width is below IdentischToleranz, or when the
    ''' cut does not face the export plane.
    ''' </summary>
    Public Function GetKnots(ByRef pKnots() As AS_Panel.AS_ExportBisetKnot, ByRef pLineIndex As Integer, currCoordinaten As AS_Panel.AS_ExportKoordinatenSystem, exportCoordinaten As AS_CoordinatenSystem) As Boolean

        Dim retthis As Boolean = _Breite < AS_Static.IdentischToleranz Or _Laenge < AS_Static.IdentischToleranz
        If retthis Then
            Return False
        End If

        Dim currCoordinatenSystem As AS_CoordinatenSystem
        Dim tmpCoordinatenSystem As AS_CoordinatenSystem
        Dim tmpCoordinatenSystemWinkel As AS_CoordinatenSystem
        Dim tmpAngle As Double


        tmpCoordinatenSystemWinkel = New AS_CoordinatenSystem(_WinkelVektor, _Neigung)
        tmpCoordinatenSystem = New AS_CoordinatenSystem(currCoordinaten)
        ' Expresses the cut's own system, built from direction and tilt, in the panel's coordinate
        ' system.
        currCoordinatenSystem = tmpCoordinatenSystem.TransformTo(tmpCoordinatenSystemWinkel)

        ' Dot product of the two Z axes. Below 0.1, the cut's normal is too far from the export
        ' normal, as when they are perpendicular or opposite, and no knots are written.
        tmpAngle = currCoordinatenSystem.VektorZ.X * exportCoordinaten.VektorZ.X + currCoordinatenSystem.VektorZ.Y * exportCoordinaten.VektorZ.Y + currCoordinatenSystem.VektorZ.Z * exportCoordinaten.VektorZ.Z
        If tmpAngle < 0.1 Then
            Return False
        End If

        ' Type 2 projects the corners into exportCoordinaten.
        GetBizierKnots(pKnots, pLineIndex, currCoordinatenSystem, exportCoordinaten, 2)

        Return True
    End Function
    ''' <summary>
    ''' Appends four corner knots, advancing pLineIndex before each write. The corners are centred
    ''' on the local origin regardless of Korrektur, and pType chooses how they are mapped.
    ''' </summary>
    Public Sub GetBizierKnots(ByRef pKnots() As AS_Panel.AS_ExportBisetKnot, ByRef pLineIndex As Integer, currCoordinaten As AS_CoordinatenSystem, exportCoordinaten As AS_CoordinatenSystem, pType As Integer)

        Dim tmpX_Ursprung As Double = 0
        Dim tmpY_Ursprung As Double = 0
        Dim tmpZ_Ursprung As Double = 0

        Dim tmpX As Double = 0
        Dim tmpY As Double = 0

        Dim tmpX_Laengs As Double = 0
        Dim tmpY_Laengs As Double = 0
        Dim tmp As Integer = 0
        While tmp <= 3

            ' Corner order for Laenge 100 and Breite 20: (50,10), (50,-10), (-50,-10), (-50,10).
            Select Case tmp
                Case 0, 4
                    tmpX_Laengs = _Laenge / 2
                    tmpY_Laengs = _Breite / 2
                Case 1
                    tmpX_Laengs = _Laenge / 2
                    tmpY_Laengs = -_Breite / 2
                Case 2
                    tmpX_Laengs = -_Laenge / 2
                    tmpY_Laengs = -_Breite / 2
                Case 3
                    tmpX_Laengs = -_Laenge / 2
                    tmpY_Laengs = _Breite / 2
            End Select
            tmpX = tmpX_Laengs
            tmpY = tmpY_Laengs

            pLineIndex += 1
            ' Type 0 keeps local coordinates. Type 1 maps them into currCoordinaten's X/Y,
            ' dropping Z. Type 2 goes to 3D and then projects. Any other value leaves the knot's X
            ' and Y as they were.
            Select Case pType
                Case 0
                    pKnots(pLineIndex).X = tmpX
                    pKnots(pLineIndex).Y = tmpY
                Case 1
                    pKnots(pLineIndex).X = currCoordinaten.Origin.X + tmpX * currCoordinaten.VektorX.X + tmpY * currCoordinaten.VektorY.X
                    pKnots(pLineIndex).Y = currCoordinaten.Origin.Y + tmpX * currCoordinaten.VektorX.Y + tmpY * currCoordinaten.VektorY.Y
                Case 2
                    tmpX_Ursprung = currCoordinaten.Origin.X + tmpX * currCoordinaten.VektorX.X + tmpY * currCoordinaten.VektorY.X
                    tmpY_Ursprung = currCoordinaten.Origin.Y + tmpX * currCoordinaten.VektorX.Y + tmpY * currCoordinaten.VektorY.Y
                    tmpZ_Ursprung = currCoordinaten.Origin.Z + tmpX * currCoordinaten.VektorX.Z + tmpY * currCoordinaten.VektorY.Z
                    ' The projection subtracts the export origin and takes dot products with the
                    ' export X and Y axes, giving 2D coordinates within that plane.
                    pKnots(pLineIndex).X = (tmpX_Ursprung - exportCoordinaten.Origin.X) * exportCoordinaten.VektorX.X + (tmpY_Ursprung - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorX.Y + (tmpZ_Ursprung - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorX.Z
                    pKnots(pLineIndex).Y = (tmpX_Ursprung - exportCoordinaten.Origin.X) * exportCoordinaten.VektorY.X + (tmpY_Ursprung - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorY.Y + (tmpZ_Ursprung - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorY.Z
            End Select
            ' Setting Prev and Next equal to the point itself makes every segment straight; IsEcke
            ' True with radius 0 marks a sharp corner.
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

            tmp += 1
        End While
        Return
    End Sub

    ''' <summary>
    ''' Creates a polygon pocket with the same plane, direction, depth, tilt, priority, start point
    ''' and mill-through flag, taking its outline from the given polyline. Length, width and
    ''' Korrektur are not carried over.
    ''' </summary>
    Public Function ClonePolyTasche(pPolyline As AS_BisetPolyline) As AS_PolyTasche
        ' The new pocket gets its own plane object built from this plane's values.
        Dim neueEbene As AS_PlattenEbene = New AS_PlattenEbene(_Ebene.Typ, _Ebene.Position, _Ebene.Vektor, _Ebene.Neigung)
        Dim lPolylie As AS_BisetPolyline
        lPolylie = pPolyline
        ' The given polyline is built without its two options and then closed before it is handed
        ' to the new pocket.
        lPolylie.Createpolyline(False, False)
        lPolylie.PolylineClose()

        Dim neueTasche As AS_PolyTasche = New AS_PolyTasche(lPolylie, _WinkelVektor, _Tiefe, _Neigung, neueEbene, Priority, Position)
        neueTasche.IsMillThrough = IsMillThrough
        Return neueTasche
    End Function

    ''' <summary>
    ''' Places a side-plane cut at its depth offset: Seitlich stores -OffsetZ, SeitlichMitte 0 and
    ''' SeitlichUnten +OffsetZ in Position.Y. Top and bottom planes are left unchanged.
    ''' </summary>
    Public Sub SetOffsetZ(OffsetZ As Double)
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
    ''' The plane converts Position.Y back to an offset, the counterpart of SetOffsetZ.
    ''' </summary>
    Public Function GetOffsetZ() As Double
        Return _Ebene.GetOffsetZ(_Position.Y)
    End Function

    ''' <summary>
    ''' Classifies the cut. A cut running along X on a side plane, whose offset equals half its
    ''' width, is a rebate; any other side-plane cut is TascheSeite and any top or bottom cut is
    ''' TascheOben.
    ''' </summary>
    Public Function GetFalzType() As AS_FalzTyp
        ' Only a direction vector with near-zero Y, meaning the cut runs along X, can be a rebate.
        If Math.Abs(_WinkelVektor.Y) < AS_Static.ParallelToleranz Then
            If _Ebene.Typ = AS_PlattenEbene.AS_EbenenTyp.Seitlich Then
                ' On Seitlich, Position.Y is -OffsetZ (see SetOffsetZ), so this tests OffsetZ =
                ' Breite/2. With Breite 20, Position.Y -10 matches.
                If (Math.Abs(-_Position.Y - _Breite / 2) < AS_Static.IdentischToleranz) Then
                    ' If the plane vector's X component exceeds 0.7 in magnitude, the rebate is
                    ' classified as FalzStirnOben instead of FalzOben.
                    If Math.Abs(_Ebene.Vektor.X) > 0.7 Then
                        Return AS_FalzTyp.FalzStirnOben
                    End If
                    Return AS_FalzTyp.FalzOben
                End If

            ElseIf _Ebene.Typ = AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten Then
                ' On SeitlichUnten, Position.Y is +OffsetZ, so the same half-width test applies
                ' without the sign flip.
                If (Math.Abs(_Position.Y - _Breite / 2) < AS_Static.IdentischToleranz) Then
                    If Math.Abs(_Ebene.Vektor.X) > 0.7 Then
                        Return AS_FalzTyp.FalzStirnUnten
                    End If
                    Return AS_FalzTyp.FalzUnten
                End If
            End If
        End If
        ' Any side-plane cut that did not qualify as a rebate, including every SeitlichMitte cut,
        ' falls through to TascheSeite.
        If _Ebene.IsSeitlich Then
            Return AS_FalzTyp.TascheSeite
        End If
        Return AS_FalzTyp.TascheOben
    End Function
End Class
