''' <summary>
''' Describes one saw cut on a panel plane as a 2D segment from start point to end point in that
''' plane's coordinates, with kerf width, depth, tilt, side correction, through-cut flag and
''' priority. The binary constructor, GetSaveData and GetData share one layout of two consecutive
''' records, the first for the plane and the second for the cut, and each leaves the running index
''' on the second record. Move, Rotate, SetPosition, SetOffsetZ and Setlength change the endpoints
''' in place, and top, bottom and side planes are handled differently. GetFaces, GetFaces3d and
''' GetKnots/GetBizierKnots build export geometry from the current endpoints: a closed kerf outline
''' with top and bottom vertices, a list of clip faces, or two straight-line knots.
''' </summary>
Public Class AS_SaegeSchnitt

    '--- members -----------------------------------------------------------------------------------------------
    Private _Priority As Integer = 0
    Private _StartPoint As AS_Point2d           'Punkt - Anfang der Schnittlinie. Wenn nur ein Punkt (Start / End) ist Schnitt auch nur Punktartig
    Private _EndPoint As AS_Point2d             'Punkt - Ende der Schnittlinie
    Private _Tiefe As Double                    'Tiefe der Schnittlinie bezogen auf Ebene in der geschnitten wird
    Private _IsCutThrough As Boolean            'Wenn Schnitt durch die Platte gehen soll (Tiefe = Plattendicke) = true, sonst Tiefe = Schnittieffe
    Private _SchnittBreite As Double            'Schnittbreite eines Sägeschnittes
    Private _Neigung As Double                  'Neigung des Sägeschnittes
    Private _Ebene As AS_PlattenEbene           'Ebene in der Ausgeschnitten wird
    ''' <summary>
    ''' Held only in memory: neither save routine writes it and the binary constructor does not read
    ''' it, so a loaded cut has the enum default ObenBuendig.
    ''' </summary>
    Private _EndTyp As AS_SaegeEndTyp
    ''' <summary>
    ''' Not set by either constructor and not saved, so every new or loaded cut starts at 0 until a
    ''' caller assigns it.
    ''' </summary>
    Private _Index As Integer = 0               'Index des Schnittes, für Loop durch alle Schnitte

    Public Enum AS_SaegeEndTyp
        ObenBuendig
        UntenBuendig
    End Enum

    ''' <summary>
    ''' Chooses which side of the start-to-end line the kerf lies on; GetFaces and GetFaces3d turn
    ''' it into two lateral offsets, and the save routines store it as Sicht code 0, 1 or 2.
    ''' </summary>
    Public Enum AS_Korrektur
        Middle
        Right
        Left
    End Enum

    ''' <summary>
    ''' An unset value is Middle (enum value 0), which is also what a loaded record keeps when its
    ''' Sicht code is not 0, 1 or 2.
    ''' </summary>
    Private _Korrektur As AS_Korrektur

    '--- properties --------------------------------------------------------------------------------------------

    Public Property Priority() As Integer

        Get

            Return _Priority

        End Get

        Set(ByVal value As Integer)
            _Priority = value
        End Set
    End Property


    ''' <summary>
    ''' When True, GetFaces and GetFaces3d use the plate thickness as the depth instead of Tiefe,
    ''' but only on planes that are not side planes.
    ''' </summary>
    Public Property IsCutThrough() As Boolean

        Get
            Return _IsCutThrough
        End Get

        Set(ByVal pIsCutThrough As Boolean)
            _IsCutThrough = pIsCutThrough
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return _Index
        End Get

        Set(ByVal pIndex As Integer)
            _Index = pIndex
        End Set
    End Property

    Public Property StartPoint() As AS_Point2d
        Get
            Return _StartPoint
        End Get
        Set(ByVal value As AS_Point2d)
            _StartPoint = value
        End Set
    End Property

    Public Property EndPoint() As AS_Point2d
        Get
            Return _EndPoint
        End Get

        Set(ByVal pEndPoint As AS_Point2d)
            _EndPoint = pEndPoint
        End Set
    End Property


    ''' <summary>
    ''' Midpoint of the segment, recomputed on every read. For example, start (0,0) and end (100,20)
    ''' give (50,10); GetBizierKnots and SetPosition use it as the local origin of the cut.
    ''' </summary>
    Public ReadOnly Property Position() As AS_Point2d

        Get
            Return New AS_Point2d((_StartPoint.X + _EndPoint.X) / 2, (_StartPoint.Y + _EndPoint.Y) / 2)
        End Get
    End Property

    Public ReadOnly Property WinkelVektor() As AS_Vector2d
        Get
            Dim lX As Double = 0
            Dim lY As Double = 0
            ' Mathe.VektorLaengs2d fills lX/lY with the start-to-end direction; when it reports
            ' failure the direction falls back to the X axis (1,0), so the coordinate systems
            ' built from this vector still get a usable axis.
            If Not Mathe.VektorLaengs2d(_StartPoint.X, _StartPoint.Y, _EndPoint.X, _EndPoint.Y, lX, lY) Then
                lX = 1
                lY = 0
            End If


            Return New AS_Vector2d(lX, lY)
        End Get
    End Property

    ''' <summary>
    ''' Same value as Getlength: the planar distance between the two endpoints.
    ''' </summary>
    Public ReadOnly Property Laenge() As Double
        Get
            Return Mathe.Distance(_StartPoint.X, _StartPoint.Y, _EndPoint.X, _EndPoint.Y)
        End Get
    End Property

    Public Property Tiefe() As Double
        Get
            Return _Tiefe
        End Get

        Set(ByVal value As Double)
            _Tiefe = value
        End Set
    End Property

    Public Property SchnittBreite() As Double
        Get
            Return _SchnittBreite
        End Get

        Set(ByVal pSchnittbreite As Double)
            _SchnittBreite = pSchnittbreite
        End Set
    End Property

    ''' <summary>
    ''' Unlike the first constructor, this setter stores any value unchanged, with no substitution
    ''' near 0 or 180.
    ''' </summary>
    Public Property Neigung() As Double
        Get
            Return _Neigung
        End Get

        Set(ByVal pNeigung As Double)
            _Neigung = pNeigung
        End Set
    End Property

    Public Property Ebene() As AS_PlattenEbene
        Get
            Return _Ebene
        End Get

        Set(ByVal pEbene As AS_PlattenEbene)
            _Ebene = pEbene
        End Set
    End Property

    Public Property EndTyp() As AS_SaegeEndTyp
        Get
            Return _EndTyp
        End Get

        Set(ByVal pEndTyp As AS_SaegeEndTyp)
            _EndTyp = pEndTyp
        End Set
    End Property

    Public Property Korrektur() As AS_Korrektur
        Get
            Return _Korrektur
        End Get

        Set(ByVal pKorrektur As AS_Korrektur)
            _Korrektur = pKorrektur
        End Set
    End Property

    '--- methods -----------------------------------------------------------------------------------------------

    '--- constructors ---
    Public Sub New(ByVal pStartPoint As AS_Point2d, pEndPoint As AS_Point2d,
                   ByVal pTiefe As Double, ByVal pSchnittBreite As Double,
                   ByVal pNeigung As Double, ByVal pEbene As AS_PlattenEbene,
                   ByVal pEndTyp As AS_SaegeEndTyp, ByVal pIsCutThrough As Boolean, pKorrektur As AS_SaegeSchnitt.AS_Korrektur,
                   ByVal pPriority As Integer)

        _StartPoint = pStartPoint
        _EndPoint = pEndPoint
        _Tiefe = pTiefe
        _IsCutThrough = pIsCutThrough

        ' A tilt within ParallelToleranz of 0 or 180, or outside that range, is replaced by 90;
        ' for example 0 or 180 becomes 90, while 45 stays 45.
        If pNeigung > 180 - ParallelToleranz Or pNeigung < 0 + ParallelToleranz Then
            _Neigung = 90
        Else
            _Neigung = pNeigung
        End If

        _Ebene = pEbene
        _EndTyp = pEndTyp
        _SchnittBreite = pSchnittBreite
        _Priority = pPriority
        _Korrektur = pKorrektur
    End Sub

    '--- constructor: Data vom Binärfile -------------------------------------
    Public Sub New(ByRef dataIndex As Integer, ByRef pData() As AS_Panel.AS_SaveData)
        ' Reads two consecutive records starting at dataIndex; the plane type defaults to VonOben
        ' so an unknown Sicht code still yields a valid plane.
        Dim lEbenenTyp As AS_PlattenEbene.AS_EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonOben

        ' Sicht codes 0 to 4 are the inverse of the mapping written by GetSaveData and GetData.
        Select Case pData(dataIndex).Sicht
            Case 0 : lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonOben
            Case 1 : lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonUnten
            Case 2 : lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.Seitlich
            Case 3 : lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
            Case 4 : lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
        End Select

        ' Plane record layout: X1/Y1 is the plane position, Z1/X2 its vector and Z2 its tilt,
        ' matching GetSaveData.
        _Ebene = New AS_PlattenEbene(lEbenenTyp, _
                                     New AS_Point2d(pData(dataIndex).X1, pData(dataIndex).Y1), _
                                     New AS_Vector2d(pData(dataIndex).Z1, pData(dataIndex).X2), pData(dataIndex).Z2)
        _Neigung = pData(dataIndex).Wnkl
        _Priority = pData(dataIndex).Farb
        ' Moves to the cut record; on return dataIndex points at this last consumed record, not
        ' past it, the same convention the save routines follow.
        dataIndex += 1

        _StartPoint = New AS_Point2d(pData(dataIndex).X1, pData(dataIndex).Y1)
        _SchnittBreite = pData(dataIndex).Z1
        ' The kept tilt comes from X2 of the cut record, where GetSaveData writes _Neigung; the
        ' tilt substitution of the first constructor is not applied here.
        _Neigung = pData(dataIndex).X2
        _EndPoint = New AS_Point2d(pData(dataIndex).Y2, pData(dataIndex).Z2)
        _Tiefe = pData(dataIndex).Wnkl

        ' Only the exact value 1 marks a through cut; any other Farb value reads as not through.
        If pData(dataIndex).Farb = 1 Then
            _IsCutThrough = True
        Else
            _IsCutThrough = False
        End If

        ' Sicht is reused here for the side correction; codes other than 0, 1 or 2 leave
        ' _Korrektur at Middle.
        Select Case pData(dataIndex).Sicht
            Case 0 : _Korrektur = AS_SaegeSchnitt.AS_Korrektur.Middle
            Case 1 : _Korrektur = AS_SaegeSchnitt.AS_Korrektur.Right
            Case 2 : _Korrektur = AS_SaegeSchnitt.AS_Korrektur.Left
        End Select
    End Sub

    '--- Getdata -------------------------------------------------------------
    Public Sub GetData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData() As AS_Panel.AS_ExportData)

        'Ebene als Punkt
        dataIndex += 1
        ' Pre-increments so the two records go to dataIndex+1 and dataIndex+2; the array must have
        ' room for both, and the index ends on the second record. Field mapping mirrors
        ' GetSaveData: w1/h1/t1/w2/h2/t2/wnkl correspond to X1/Y1/Z1/X2/Y2/Z2/Wnkl.
        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = _Ebene.Position.X
        pData(dataIndex).h1_sp = _Ebene.Position.Y
        pData(dataIndex).t1_sp = _Ebene.Vektor.X
        pData(dataIndex).w2_sp = _Ebene.Vektor.Y
        pData(dataIndex).t2_sp = _Ebene.Neigung
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben : pData(dataIndex).sicht_sp = 0
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten : pData(dataIndex).sicht_sp = 1
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich : pData(dataIndex).sicht_sp = 2
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte : pData(dataIndex).sicht_sp = 3
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten : pData(dataIndex).sicht_sp = 4
        End Select
        ' The priority travels in the colour field of the plane record, not the cut record.
        pData(dataIndex).farb_sp = _Priority

        'Sägeschnitt
        dataIndex += 1
        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = _StartPoint.X
        pData(dataIndex).h1_sp = _StartPoint.Y
        pData(dataIndex).t1_sp = _SchnittBreite
        pData(dataIndex).w2_sp = _Neigung
        pData(dataIndex).h2_sp = _EndPoint.X
        pData(dataIndex).t2_sp = _EndPoint.Y
        pData(dataIndex).wnkl_sp = _Tiefe
        If _IsCutThrough Then
            ' Through-cut flag is encoded as 1 or 0 in the cut record's colour field.
            pData(dataIndex).farb_sp = 1
        Else
            pData(dataIndex).farb_sp = 0
        End If

        Select Case _Korrektur
            Case AS_SaegeSchnitt.AS_Korrektur.Middle : pData(dataIndex).sicht_sp = 0
            Case AS_SaegeSchnitt.AS_Korrektur.Right : pData(dataIndex).sicht_sp = 1
            Case AS_SaegeSchnitt.AS_Korrektur.Left : pData(dataIndex).sicht_sp = 2
        End Select

    End Sub

    '--- getSaveData ---------------------------------------------------------------------        
    Public Sub GetSaveData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData() As AS_Panel.AS_SaveData)

        'Ebene als Punkt
        dataIndex += 1
        ' Writes the plane record then the cut record in the layout the binary constructor reads
        ' back, so any change to field order here must be made there too; dataIndex is
        ' pre-incremented and ends on the cut record.
        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = _Ebene.Position.X
        pData(dataIndex).Y1 = _Ebene.Position.Y
        pData(dataIndex).Z1 = _Ebene.Vektor.X
        pData(dataIndex).X2 = _Ebene.Vektor.Y
        pData(dataIndex).Z2 = _Ebene.Neigung
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben : pData(dataIndex).Sicht = 0
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten : pData(dataIndex).Sicht = 1
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich : pData(dataIndex).Sicht = 2
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte : pData(dataIndex).Sicht = 3
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten : pData(dataIndex).Sicht = 4
        End Select
        ' Priority is stored in Farb of the plane record, which the binary constructor reads back
        ' into _Priority.
        pData(dataIndex).Farb = _Priority

        'Sägeschnitt
        dataIndex += 1
        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = _StartPoint.X
        pData(dataIndex).Y1 = _StartPoint.Y
        pData(dataIndex).Z1 = _SchnittBreite
        ' The tilt goes to X2 and the end point is split over Y2 and Z2, matching the reads in the
        ' binary constructor.
        pData(dataIndex).X2 = _Neigung
        pData(dataIndex).Y2 = _EndPoint.X
        pData(dataIndex).Z2 = _EndPoint.Y
        pData(dataIndex).Wnkl = _Tiefe
        If _IsCutThrough Then
            pData(dataIndex).Farb = 1
        Else
            pData(dataIndex).Farb = 0
        End If

        Select Case _Korrektur
            Case AS_SaegeSchnitt.AS_Korrektur.Middle : pData(dataIndex).Sicht = 0
            Case AS_SaegeSchnitt.AS_Korrektur.Right : pData(dataIndex).Sicht = 1
            Case AS_SaegeSchnitt.AS_Korrektur.Left : pData(dataIndex).Sicht = 2
        End Select

    End Sub

    '--- Move ----------------------------------------------------------------------------
    Public Sub Move(ByVal pX As Double, ByVal pFaktorX As Double, ByVal pY As Double, ByVal pFaktorY As Double)

        ' Each endpoint coordinate is scaled by its factor and then shifted, x' = pX + x*pFaktorX;
        ' for side planes the plane itself is moved and the endpoints stay in plane coordinates.
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                _Ebene.Move(pX, pFaktorX, pY, pFaktorY)
                ' A negative product means exactly one axis is mirrored, so X of both points is
                ' negated; both factors negative is a 180-degree turn and needs no change.
                If (pFaktorX * pFaktorY < 0) Then
                    _StartPoint.X = -_StartPoint.X
                    _EndPoint.X = -_EndPoint.X
                End If

            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                ' Example: start (10,5) with pX=100, pFaktorX=-1, pY=0, pFaktorY=1 becomes (90,5).
                _StartPoint.X = pX + _StartPoint.X * pFaktorX
                _StartPoint.Y = pY + _StartPoint.Y * pFaktorY
                _EndPoint.X = pX + _EndPoint.X * pFaktorX
                _EndPoint.Y = pY + _EndPoint.Y * pFaktorY
                ' A single-axis mirror reverses which side of the start-to-end direction is left
                ' or right; swapping start and end reverses the direction as well, so a Left or
                ' Right correction keeps the kerf on the same physical side.
                If (pFaktorX * pFaktorY < 0) Then
                    Mathe.Swap(_StartPoint.X, _EndPoint.X)
                    Mathe.Swap(_StartPoint.Y, _EndPoint.Y)
                End If

            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                _StartPoint.X = pX + _StartPoint.X * pFaktorX
                ' On the bottom plane the Y shift is applied with opposite sign, consistent with
                ' Rotate treating bottom-plane Y as mirrored.
                _StartPoint.Y = -pY + _StartPoint.Y * pFaktorY
                _EndPoint.X = pX + _EndPoint.X * pFaktorX
                _EndPoint.Y = -pY + _EndPoint.Y * pFaktorY
                If (pFaktorX * pFaktorY < 0) Then
                    Mathe.Swap(_StartPoint.X, _EndPoint.X)
                    Mathe.Swap(_StartPoint.Y, _EndPoint.Y)
                End If

        End Select
    End Sub
    '--- getFaces ------------------------------------------------------------------------------
    Public Sub GetFaces(ByRef pDataIndex As Integer, pTypeNr As Integer, pIndex As Integer, pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pPlattenStaerke As Double, ByRef pData() As AS_Panel.AS_ExportBisetVertex3d, pIsEnabled As Boolean)


        ' Writes five vertex entries tracing the kerf rectangle, each with a top point and a
        ' bottom point; nothing is written when the segment is shorter than IdentischToleranz.
        Dim lX As Double = 0
        Dim lY As Double = 0
        'Versätze (innen / außen)
        Dim lOffsetA As Double
        Dim lOffsetI As Double
        Dim lVersatz As Double
        Dim lZ As Double

        Dim lXS1 As Double = 0
        Dim lXS2 As Double = 0
        Dim lYS1 As Double = 0
        Dim lYS2 As Double = 0
        Dim lZS1 As Double = 0
        Dim lZS2 As Double = 0
        Dim lLength As Double

        'SaegerichtungVersatz 
        lVersatz = _SchnittBreite
        ' A zero or negative kerf width would give a flat outline, so DefaultSaegeBreite is used
        ' instead.
        If lVersatz < IdentischToleranz Then lVersatz = DefaultSaegeBreite

        ' Middle centres the kerf on the line. With width 4: Middle gives offsets +2 and -2, Right
        ' gives 0 and -4 (entirely on the negative local Y side), Left gives 4 and 0.
        lOffsetA = lVersatz / 2
        lOffsetI = -lVersatz / 2

        Select Case _Korrektur
            Case AS_SaegeSchnitt.AS_Korrektur.Right
                lOffsetA = 0
                lOffsetI = -lVersatz
            Case AS_SaegeSchnitt.AS_Korrektur.Left
                lOffsetA = lVersatz
                lOffsetI = 0
        End Select

        'tiefe
        lZ = _Tiefe
        ' Side planes always use Tiefe, even for a through cut.
        If _IsCutThrough AndAlso Not _Ebene.IsSeitlich Then
            lZ = pPlattenStaerke
        End If

        'durchkorrigieren
        If ((_Neigung - 90) >= MatheParallelWinkelToleranz) Then
            ' Applied only when the tilt exceeds 90 by at least MatheParallelWinkelToleranz; the
            ' depth is divided by the cosine of the deviation so that the tilted edge is
            ' lengthened, and a tilt below 90 leaves lZ unchanged.
            lZ = lZ / Mathe.Cos(_Neigung - 90)
        End If

        'Länge
        lLength = Mathe.Distance(_StartPoint.X, _StartPoint.Y, _EndPoint.X, _EndPoint.Y)

        ' Below this length no direction can be formed, so the method writes nothing and
        ' pDataIndex stays unchanged.
        If lLength > IdentischToleranz Then

            ' Winkelvektor und Achsenkreuz
            Dim lCurrCoordinaten As New AS_CoordinatenSystem(Me.WinkelVektor, Me._Neigung)
            ' The supplied system is combined with the cut's own axes (direction from
            ' WinkelVektor, tilted by _Neigung), so local X runs along the cut and local Z follows
            ' the tilt.
            Dim lImportCoordinaten As New AS_CoordinatenSystem(pKoordinaten)
            Dim lKoordinaten As AS_CoordinatenSystem = lImportCoordinaten.TransformTo(lCurrCoordinaten)

            ' Steps 0 to 3 are the rectangle corners, going along the outer offset and back along
            ' the inner one; step 4 repeats step 0 to close the outline, which is why five entries
            ' are written.
            For lStep As Integer = 0 To 4
                Select Case lStep
                    ' Local X is centred on the segment, from -length/2 to +length/2; for length
                    ' 100 this gives -50 and +50.
                    Case 0, 4
                        lX = -lLength / 2
                        lY = lOffsetA
                    Case 1
                        lX = lLength / 2
                        lY = lOffsetA
                    Case 2
                        lX = lLength / 2
                        lY = lOffsetI
                    Case 3
                        lX = -lLength / 2
                        lY = lOffsetI
                End Select

                lXS1 = lX
                lYS1 = lY
                lZS1 = 0
                lXS2 = lX
                lYS2 = lY
                ' The top point lies on the plane (z=0) and the bottom point lies at depth lZ
                ' below it along local Z.
                lZS2 = -lZ

                ' Pre-increment: entries are written from pDataIndex+1, and the index ends on the
                ' last vertex written.
                pDataIndex += 1
                pData(pDataIndex).Color = pTypeNr
                pData(pDataIndex).Kenn = pIndex
                pData(pDataIndex).IsEnabled = pIsEnabled
                ' World position = origin + x*VektorX + y*VektorY + z*VektorZ of the combined
                ' system; the same formula with the bottom coordinates gives UntenX/Y/Z.
                pData(pDataIndex).X = lKoordinaten.Origin.X + lXS1 * lKoordinaten.VektorX.X + lYS1 * lKoordinaten.VektorY.X + lZS1 * lKoordinaten.VektorZ.X
                pData(pDataIndex).Y = lKoordinaten.Origin.Y + lXS1 * lKoordinaten.VektorX.Y + lYS1 * lKoordinaten.VektorY.Y + lZS1 * lKoordinaten.VektorZ.Y
                pData(pDataIndex).Z = lKoordinaten.Origin.Z + lXS1 * lKoordinaten.VektorX.Z + lYS1 * lKoordinaten.VektorY.Z + lZS1 * lKoordinaten.VektorZ.Z
                pData(pDataIndex).UntenX = lKoordinaten.Origin.X + lXS2 * lKoordinaten.VektorX.X + lYS2 * lKoordinaten.VektorY.X + lZS2 * lKoordinaten.VektorZ.X
                pData(pDataIndex).UntenY = lKoordinaten.Origin.Y + lXS2 * lKoordinaten.VektorX.Y + lYS2 * lKoordinaten.VektorY.Y + lZS2 * lKoordinaten.VektorZ.Y
                pData(pDataIndex).UntenZ = lKoordinaten.Origin.Z + lXS2 * lKoordinaten.VektorX.Z + lYS2 * lKoordinaten.VektorY.Z + lZS2 * lKoordinaten.VektorZ.Z

            Next
        End If
    End Sub

    'getFaces3d -------------------------------------------------------------------
    Public Function GetFaces3d(pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pPlattenStaerke As Double) As ArrayList

        ' Returns an empty list when the segment is shorter than IdentischToleranz; otherwise six
        ' faces: top, bottom, then four sides.
        Dim lReturn As New ArrayList
        Dim lX As Double = 0
        Dim lY As Double = 0
        'Versätze (innen / außen)
        Dim lOffsetA As Double
        Dim lOffsetI As Double
        Dim lVersatz As Double
        Dim lZ As Double

        Dim lXS1 As Double = 0
        Dim lXS2 As Double = 0
        Dim lYS1 As Double = 0
        Dim lYS2 As Double = 0
        Dim lZS1 As Double = 0
        Dim lZS2 As Double = 0
        Dim lLength As Double

        'SaegerichtungVersatz 
        lVersatz = _SchnittBreite
        ' Width, offsets, depth and tilt correction follow the same rules as in GetFaces, so both
        ' outputs describe the same kerf.
        If lVersatz < IdentischToleranz Then lVersatz = DefaultSaegeBreite

        lOffsetA = lVersatz / 2
        lOffsetI = -lVersatz / 2

        Select Case _Korrektur
            Case AS_SaegeSchnitt.AS_Korrektur.Right
                lOffsetA = 0
                lOffsetI = -lVersatz
            Case AS_SaegeSchnitt.AS_Korrektur.Left
                lOffsetA = lVersatz
                lOffsetI = 0
        End Select

        'tiefe
        lZ = _Tiefe
        If _IsCutThrough AndAlso Not _Ebene.IsSeitlich Then
            lZ = pPlattenStaerke
        End If

        'durchkorrigieren
        If ((_Neigung - 90) >= MatheParallelWinkelToleranz) Then
            lZ = lZ / Mathe.Cos(_Neigung - 90)
        End If

        'Länge
        lLength = Mathe.Distance(_StartPoint.X, _StartPoint.Y, _EndPoint.X, _EndPoint.Y)

        If lLength > IdentischToleranz Then

            Dim lX1 As Double = 0
            Dim lY1 As Double = 0
            Dim lZ1 As Double = 0
            Dim lX2 As Double = 0
            Dim lY2 As Double = 0
            Dim lZ2 As Double = 0
            Dim lX3 As Double = 0
            Dim lY3 As Double = 0
            Dim lZ3 As Double = 0
            Dim lX4 As Double = 0
            Dim lY4 As Double = 0
            Dim lZ4 As Double = 0

            ' Winkelvektor und Achsenkreuz
            Dim lCurrCoordinaten As New AS_CoordinatenSystem(Me.WinkelVektor, Me._Neigung)
            Dim lImportCoordinaten As New AS_CoordinatenSystem(pKoordinaten)
            Dim lKoordinaten As AS_CoordinatenSystem = lImportCoordinaten.TransformTo(lCurrCoordinaten)
            ' Top face with normal along +VektorZ gets id 0 and collects the four top corners; the
            ' bottom face with the opposite normal gets id 1 and collects the bottom corners.
            Dim lOrigFace1 As New AS_Face_vi(New AS_Vector3d(lKoordinaten.VektorZ.X, lKoordinaten.VektorZ.Y, lKoordinaten.VektorZ.Z), AS_Face_vi.Typ.Clip, 0)
            Dim lOrigFace2 As New AS_Face_vi(New AS_Vector3d(-lKoordinaten.VektorZ.X, -lKoordinaten.VektorZ.Y, -lKoordinaten.VektorZ.Z), AS_Face_vi.Typ.Clip, 1)
            Dim lFaceNr As Integer = 1
            Dim lOrigFace3 As AS_Face_vi

            ' The same five-step walk as GetFaces; step 4 returns to the first corner so the last
            ' side face can close the ring.
            For lStep As Integer = 0 To 4
                Select Case lStep
                    Case 0, 4
                        lX = -lLength / 2
                        lY = lOffsetA
                    Case 1
                        lX = lLength / 2
                        lY = lOffsetA
                    Case 2
                        lX = lLength / 2
                        lY = lOffsetI
                    Case 3
                        lX = -lLength / 2
                        lY = lOffsetI
                End Select

                lXS1 = lX
                lYS1 = lY
                lZS1 = 0
                lXS2 = lX
                lYS2 = lY
                lZS2 = -lZ

                lX1 = lKoordinaten.Origin.X + lXS1 * lKoordinaten.VektorX.X + lYS1 * lKoordinaten.VektorY.X + lZS1 * lKoordinaten.VektorZ.X
                lY1 = lKoordinaten.Origin.Y + lXS1 * lKoordinaten.VektorX.Y + lYS1 * lKoordinaten.VektorY.Y + lZS1 * lKoordinaten.VektorZ.Y
                lZ1 = lKoordinaten.Origin.Z + lXS1 * lKoordinaten.VektorX.Z + lYS1 * lKoordinaten.VektorY.Z + lZS1 * lKoordinaten.VektorZ.Z
                lX2 = lKoordinaten.Origin.X + lXS2 * lKoordinaten.VektorX.X + lYS2 * lKoordinaten.VektorY.X + lZS2 * lKoordinaten.VektorZ.X
                lY2 = lKoordinaten.Origin.Y + lXS2 * lKoordinaten.VektorX.Y + lYS2 * lKoordinaten.VektorY.Y + lZS2 * lKoordinaten.VektorZ.Y
                lZ2 = lKoordinaten.Origin.Z + lXS2 * lKoordinaten.VektorX.Z + lYS2 * lKoordinaten.VektorY.Z + lZS2 * lKoordinaten.VektorZ.Z

                ' Step 4 duplicates corner 0, so it is not added again to the top or bottom face.
                If (lStep < 4) Then
                    lOrigFace1.Add(lX1, lY1, lZ1)
                    lOrigFace2.Add(lX2, lY2, lZ2)
                End If

                'Anzahl / Kennung der Flächen steigt in jedem Schritt
                If (lStep > 0) Then
                    lFaceNr += 1
                    ' From step 1 on, each step builds one side quad from the current top and
                    ' bottom points and the previous bottom and top points, with ids 2 to 5. The
                    ' placeholder zeros in lX3 to lZ4 are never used because step 0 creates no
                    ' side face.
                    lOrigFace3 = New AS_Face_vi(New AS_Vector3d(pKoordinaten.VektorZ_X, pKoordinaten.VektorZ_Y, pKoordinaten.VektorZ_Z), AS_Face_vi.Typ.Clip, lFaceNr)
                    lOrigFace3.Add(lX1, lY1, lZ1)
                    lOrigFace3.Add(lX2, lY2, lZ2)
                    lOrigFace3.Add(lX3, lY3, lZ3)
                    lOrigFace3.Add(lX4, lY4, lZ4)
                    lOrigFace3.UpdateOrigVektor()
                    lReturn.Add(lOrigFace3)
                End If

                ' Keeps this step's top and bottom points as the previous edge for the next side
                ' quad.
                lX4 = lX1
                lY4 = lY1
                lZ4 = lZ1
                lX3 = lX2
                lY3 = lY2
                lZ3 = lZ2

            Next

            ' Inserting the bottom face first and then the top face at position 0 leaves the order
            ' top, bottom, side faces.
            lReturn.Insert(0, lOrigFace2)
            lReturn.Insert(0, lOrigFace1)

        End If
        Return lReturn

    End Function

    '--- Rotate ------------------------------------------------------------------
    Public Sub Rotate(ByVal pVektorX As Double, pVektorY As Double)

        Dim lX As Double = 0
        Dim lY As Double = 0

        ' Rotation is about the origin (0,0) of the plane coordinates; for side planes the plane
        ' itself is rotated and the endpoints stay as they are.
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                _Ebene.Rotate(pVektorX, pVektorY)

            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                ' New X and Y come from Mathe.TransformBy using the vector (pVektorX, pVektorY)
                ' and its perpendicular (-pVektorY, pVektorX); both results are computed from the
                ' old coordinates before either is stored.
                lX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _StartPoint.X, _StartPoint.Y)
                lY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _StartPoint.X, _StartPoint.Y)
                _StartPoint.X = lX
                _StartPoint.Y = lY
                lX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _EndPoint.X, _EndPoint.Y)
                lY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _EndPoint.X, _EndPoint.Y)
                _EndPoint.X = lX
                _EndPoint.Y = lY

            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                ' Y is negated before and after the transform, so on the bottom plane the rotation
                ' acts in the mirrored Y sense.
                lX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _StartPoint.X, -_StartPoint.Y)
                lY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _StartPoint.X, -_StartPoint.Y)
                _StartPoint.X = lX
                _StartPoint.Y = -lY
                lX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _EndPoint.X, -_EndPoint.Y)
                lY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _EndPoint.X, -_EndPoint.Y)
                _EndPoint.X = lX
                _EndPoint.Y = -lY
        End Select
    End Sub

    '--- get Knots ---------------------------------------------------------------
    Public Function GetKnots(ByRef pKnots() As AS_Panel.AS_ExportBisetKnot, ByRef pLineIndex As Integer, ByVal currCoordinaten As AS_Panel.AS_ExportKoordinatenSystem, exportCoordinaten As AS_CoordinatenSystem) As Boolean

        Dim lLength As Double
        Dim lCurrCoordinaten As AS_CoordinatenSystem
        Dim lImportCoordinaten As AS_CoordinatenSystem
        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lDotProdukt As Double

        ' A segment shorter than IdentischToleranz produces no knots and returns False.
        lLength = Mathe.Distance(_StartPoint.X, _StartPoint.Y, _EndPoint.X, _EndPoint.Y)

        If lLength > IdentischToleranz Then

            ' Winkelvektor und Achsenkreuz
            lCurrCoordinaten = New AS_CoordinatenSystem(Me.WinkelVektor, Me._Neigung)
            lImportCoordinaten = New AS_CoordinatenSystem(currCoordinaten)
            lKoordinaten = lImportCoordinaten.TransformTo(lCurrCoordinaten)


            ' Dot product of the Z axes of the cut's system and the export system. For parallel
            ' axes it is 1; for perpendicular or opposite axes it is 0 or less.
            lDotProdukt = currCoordinaten.VektorZ_X * exportCoordinaten.VektorZ.X + currCoordinaten.VektorZ_Y * exportCoordinaten.VektorZ.Y + currCoordinaten.VektorZ_Z * exportCoordinaten.VektorZ.Z
            ' Below 0.1 the cut's plane is nearly perpendicular to or facing away from the export
            ' view, so no knots are written and False is returned.
            If lDotProdukt < 0.1 Then
                Return False
            Else
                ' Otherwise two knots are appended with projection type 2 and pLineIndex advances
                ' by 2.
                GetBizierKnots(pKnots, pLineIndex, currCoordinaten, exportCoordinaten, 2)
                Return True
            End If
        Else
            Return False
        End If


    End Function

    '--- getBizierSplineKnots --------------------------------------------------------
    Public Sub GetBizierKnots(ByRef pKnots() As AS_Panel.AS_ExportBisetKnot, ByRef pLineIndex As Integer, ByVal currCoordinaten As AS_Panel.AS_ExportKoordinatenSystem, exportCoordinaten As AS_CoordinatenSystem, pType As Integer)

        Dim lX As Double = 0
        Dim lY As Double = 0
        Dim lZ As Double = 0
        Dim lOx As Double = 0
        Dim lOy As Double = 0
        Dim lOz As Double = 0
        Dim lAngle As Double = 0

        ' Writes two knots, the start point and then the end point, each relative to the midpoint;
        ' for example start (0,0) and end (100,0) give offsets (-50,0) and (50,0).
        For i As Integer = 0 To 1
            Select Case i
                Case 0
                    lOx = _StartPoint.X - Me.Position.X
                    lOy = _StartPoint.Y - Me.Position.Y
                Case 1
                    lOx = _EndPoint.X - Me.Position.X
                    lOy = _EndPoint.Y - Me.Position.Y
            End Select

            pLineIndex += 1

            ' Type 0 keeps the raw local offsets; any type other than 0, 1 or 2 leaves X and Y of
            ' the knot untouched but still fills the remaining fields.
            Select Case pType
                Case 0
                    pKnots(pLineIndex).X = lOx
                    pKnots(pLineIndex).Y = lOy
                Case 1
                    ' Type 1 maps the offsets into the given system using only the X and Y
                    ' components of its axes and origin.
                    pKnots(pLineIndex).X = currCoordinaten.Origin_X + lOx * currCoordinaten.VektorX_X + lOy * currCoordinaten.VektorY_X
                    pKnots(pLineIndex).Y = currCoordinaten.Origin_Y + lOx * currCoordinaten.VektorX_Y + lOy * currCoordinaten.VektorY_Y
                Case 2
                    lX = currCoordinaten.Origin_X + lOx * currCoordinaten.VektorX_X + lOy * currCoordinaten.VektorY_X
                    lY = currCoordinaten.Origin_Y + lOx * currCoordinaten.VektorX_Y + lOy * currCoordinaten.VektorY_Y
                    lZ = currCoordinaten.Origin_Z + lOx * currCoordinaten.VektorX_Z + lOy * currCoordinaten.VektorY_Z
                    ' Type 2 maps the offsets to a 3D point and then projects it onto the export
                    ' system, taking the dot product of (point - export origin) with the export X
                    ' and Y axes.
                    pKnots(pLineIndex).X = (lX - exportCoordinaten.Origin.X) * exportCoordinaten.VektorX.X + (lY - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorX.Y + (lZ - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorX.Z
                    pKnots(pLineIndex).Y = (lX - exportCoordinaten.Origin.X) * exportCoordinaten.VektorY.X + (lY - exportCoordinaten.Origin.Y) * exportCoordinaten.VektorY.Y + (lZ - exportCoordinaten.Origin.Z) * exportCoordinaten.VektorY.Z
            End Select

            ' Previous and next handles equal the knot itself, so the segment between the two
            ' knots has no curvature handles.
            pKnots(pLineIndex).X_Prev = pKnots(pLineIndex).X
            pKnots(pLineIndex).Y_Prev = pKnots(pLineIndex).Y
            pKnots(pLineIndex).X_Next = pKnots(pLineIndex).X
            pKnots(pLineIndex).Y_Next = pKnots(pLineIndex).Y

            ' Both knots are marked as plain corners with no radius, tilt, marking or identifiers.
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

    '--- Set Position -------------------------------------------------------------
    Public Function SetPosition(ByVal pStartX As Double, ByVal pStartY As Double, ByVal pEndX As Double, ByVal pEndY As Double, pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem) As Boolean

        Dim ln As AS_Vector3d
        Dim lv As AS_Vector3d
        Dim lo As AS_Point3d
        Dim lp As AS_Point3d
        Dim lx As Double
        Dim ly As Double

        Dim xDiff As Double = 0
        Dim yDiff As Double = 0
        Dim zDiff As Double = 0

        ' Each input point is taken in the import system and handed to Mathe.KreuzungsPunktEbene
        ' with the import Z axis and the origin and Z axis of the current system; lp receives the
        ' result.
        ln = New AS_Vector3d(pImportKoordinaten.VektorZ_X, pImportKoordinaten.VektorZ_Y, pImportKoordinaten.VektorZ_Z)
        lv = New AS_Vector3d(pCurrKoordinaten.VektorZ_X, pCurrKoordinaten.VektorZ_Y, pCurrKoordinaten.VektorZ_Z)
        lo = New AS_Point3d(pCurrKoordinaten.Origin_X, pCurrKoordinaten.Origin_Y, pCurrKoordinaten.Origin_Z)
        lp = New AS_Point3d(0, 0, 0)

        ' The midpoint is read before either endpoint changes, because Position depends on both;
        ' reading it later would shift the end point by the already updated start point.
        lx = Me.Position.X
        ly = Me.Position.Y

        ' The 2D start point is expanded to 3D with the import origin and the import X and Y axes,
        ' so only the in-plane part of the import system is used.
        Dim lPoint As New AS_Point3d(pImportKoordinaten.Origin_X + pStartX * pImportKoordinaten.VektorX_X + pStartY * pImportKoordinaten.VektorY_X, pImportKoordinaten.Origin_Y + pStartX * pImportKoordinaten.VektorX_Y + pStartY * pImportKoordinaten.VektorY_Y, pImportKoordinaten.Origin_Z + pStartX * pImportKoordinaten.VektorX_Z + pStartY * pImportKoordinaten.VektorY_Z)
        Dim lOkay As Boolean = Mathe.KreuzungsPunktEbene(lPoint, ln, lo, lv, lp)

        If lOkay Then
            ' On success the point is expressed in the current system by dot products with its X
            ' and Y axes, then offset by the old midpoint.
            _StartPoint.X = lx + (lp.X - pCurrKoordinaten.Origin_X) * pCurrKoordinaten.VektorX_X + (lp.Y - pCurrKoordinaten.Origin_Y) * pCurrKoordinaten.VektorX_Y + (lp.Z - pCurrKoordinaten.Origin_Z) * pCurrKoordinaten.VektorX_Z
            _StartPoint.Y = ly + (lp.X - pCurrKoordinaten.Origin_X) * pCurrKoordinaten.VektorY_X + (lp.Y - pCurrKoordinaten.Origin_Y) * pCurrKoordinaten.VektorY_Y + (lp.Z - pCurrKoordinaten.Origin_Z) * pCurrKoordinaten.VektorY_Z
        Else
            ' When the call reports failure the import coordinates are stored directly, with no
            ' conversion.
            _StartPoint.X = pStartX
            _StartPoint.Y = pStartY
        End If


        lPoint = New AS_Point3d(pImportKoordinaten.Origin_X + pEndX * pImportKoordinaten.VektorX_X + pEndY * pImportKoordinaten.VektorY_X, pImportKoordinaten.Origin_Y + pEndX * pImportKoordinaten.VektorX_Y + pEndY * pImportKoordinaten.VektorY_Y, pImportKoordinaten.Origin_Z + pEndX * pImportKoordinaten.VektorX_Z + pEndY * pImportKoordinaten.VektorY_Z)
        lOkay = Mathe.KreuzungsPunktEbene(lPoint, ln, lo, lv, lp)

        If lOkay Then
            _EndPoint.X = lx + (lp.X - pCurrKoordinaten.Origin_X) * pCurrKoordinaten.VektorX_X + (lp.Y - pCurrKoordinaten.Origin_Y) * pCurrKoordinaten.VektorX_Y + (lp.Z - pCurrKoordinaten.Origin_Z) * pCurrKoordinaten.VektorX_Z
            _EndPoint.Y = ly + (lp.X - pCurrKoordinaten.Origin_X) * pCurrKoordinaten.VektorY_X + (lp.Y - pCurrKoordinaten.Origin_Y) * pCurrKoordinaten.VektorY_Y + (lp.Z - pCurrKoordinaten.Origin_Z) * pCurrKoordinaten.VektorY_Z
        Else
            _EndPoint.X = pEndX
            _EndPoint.Y = pEndY
        End If

        ' Returns True in every case, including when one or both points fall back to the import
        ' coordinates.
        Return True

    End Function

    '--- SetOffsetZ -------------------------------------------------------------------
    Public Sub SetOffsetZ(OffsetZ As Double)

        ' Only horizontal cuts, whose start and end Y agree within IdentischToleranz, are moved.
        ' With OffsetZ 5, Seitlich puts both Y at -5, SeitlichMitte at 0 and SeitlichUnten at +5;
        ' other plane types are left unchanged.
        If Math.Abs(_StartPoint.Y - _EndPoint.Y) < IdentischToleranz Then
            Select Case _Ebene.Typ
                Case AS_PlattenEbene.AS_EbenenTyp.Seitlich : _StartPoint.Y = -OffsetZ : _EndPoint.Y = -OffsetZ
                Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte : _StartPoint.Y = 0 : _EndPoint.Y = 0
                Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten : _StartPoint.Y = OffsetZ : _EndPoint.Y = OffsetZ
            End Select
        End If
    End Sub
    '--- GetOffsetZ -------------------------------------------------------------------
    Public Function GetOffsetZ() As Double

        ' The mean Y of the two endpoints is passed to the plane, which turns it into the offset.
        Return _Ebene.GetOffsetZ((_StartPoint.Y + _EndPoint.Y) / 2)
    End Function


    '--- GetLength ---------------------------------------------------------------------
    Public Function Getlength() As Double


        ' Planar distance between the endpoints, the same value as Laenge.
        Return Mathe.Distance(_StartPoint.X, _StartPoint.Y, _EndPoint.X, _EndPoint.Y)
    End Function

    '--- Setlength ---------------------------------------------------------------------
    Public Sub Setlength(ByVal pLength As Double)

        Dim lDifference As Double
        Dim lVektorX As Double
        Dim lVektorY As Double

        ' Only horizontal cuts with a target length above IdentischToleranz are resized; in all
        ' other cases the endpoints are left as they are.
        If Math.Abs(_StartPoint.Y - _EndPoint.Y) < IdentischToleranz AndAlso pLength > IdentischToleranz Then

            lDifference = 0
            lVektorX = 0
            lVektorY = 0

            ' Fills lVektorX/lVektorY with the start-to-end direction and lDifference with the
            ' current length; if the call fails, nothing changes.
            If Mathe.VektorLaengs2d(_StartPoint.X, _StartPoint.Y, _EndPoint.X, _EndPoint.Y, lVektorX, lVektorY, lDifference) Then

                ' Half the length change moves each end outward along the direction, so the
                ' midpoint stays put. For example, start (0,0), end (100,0) and target 120 give
                ' 10, so the new ends are (-10,0) and (110,0); a shorter target gives a negative
                ' value and pulls both ends inward.
                lDifference = (pLength - lDifference) / 2
                _StartPoint.X += lDifference * -lVektorX
                _StartPoint.Y += lDifference * -lVektorY
                _EndPoint.X += lDifference * lVektorX
                _EndPoint.Y += lDifference * lVektorY

            End If
        End If
    End Sub

End Class
